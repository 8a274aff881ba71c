Imports System.Data
Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Common

        ''' <summary>The rows of the hidden header of the expanded WBS sheet (what a column shows).</summary>
        Public Enum Row
            ''' <summary>The kind of the column ("Field", "Minutes", "Condensed", ...).</summary>
            ColumnKind = 0
            ''' <summary>The number of the column.</summary>
            ColumnNumber = 1
            ''' <summary>The field name (or the task information) the column shows.</summary>
            FieldnameOrTaskInfo = 7
            SecondName = 8
            ThirdName = 9
        End Enum

        ''' <summary>The view code that reaches the column definitions of every view.</summary>
        Public Shared ReadOnly Property COLUMNDEFFINITION_FOR_ALL_VIEWS As Estimate.View
            Get
                Return Estimate.View.AllColumns
            End Get
        End Property

        ''' <summary>An object of the customer's own functions for workbooks (set by the program when such a library is installed).</summary>
        Public Shared Property CustomFunctionsImageObject As Object
        ''' <summary>An object of the customer's own connection rules (profiles of users), when installed.</summary>
        Public Shared Property CustomConnectionImageObject As Object

        ''' <summary>Debugging output of the calculation is wanted (with DebugNr).</summary>
        Public Property Debugging As Boolean

        ''' <summary>Set when the user works outside the domain: estimates linked to a project are then not synchronised with it.</summary>
        Public Property NotInDomain As Boolean

        ''' <summary>A number written for SQL (invariant culture, full precision).</summary>
        Public Shared Function Float2SQLString(ByVal Value As Double) As String
            Return Value.ToString("R", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A number formatted for the current culture with a number format of a field.</summary>
        Public Shared Function FormatNumberToGlobal(ByVal Value As Object, ByVal NumberFormat As String) As String
            If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
            If Not IsNumeric(Value) Then Return CStr(Value)
            Dim d = CDbl(Value)
            If String.IsNullOrEmpty(NumberFormat) Then Return d.ToString(Globalization.CultureInfo.CurrentCulture)
            Try
                Return d.ToString(NumberFormat.Replace("""", ""), Globalization.CultureInfo.CurrentCulture)
            Catch
                Return d.ToString(Globalization.CultureInfo.CurrentCulture)
            End Try
        End Function

#Region "Buffers"

        ''' <summary>
        ''' What the copy buffers hold: for the minutes (IsBoQ False) the buffers of rows, for the WBS
        ''' the buffers of branches (UseUndoRedoBuffer: the undo buffers rather than the copy ones).
        ''' The buffers are read from the buffer file attached to the estimate.
        ''' </summary>
        Public Function GetBufferImage(ByVal IsBoQ As Boolean, ByVal UseUndoRedoBuffer As Boolean, ByVal Estimate As Estimate) As BufferImage
            Dim image As New BufferImage
            If Estimate Is Nothing OrElse Estimate.EstimateConnection Is Nothing Then Return image
            Dim attached = Estimate.IsDatabaseAttached("UndoRedoBuffer")
            Dim schema = If(attached, "UndoRedoBuffer", "main")
            If IsBoQ Then
                If Not attached Then Return image
                Dim prefix = If(UseUndoRedoBuffer, "x", "c")
                Dim dt = Estimate.GetDataTable("SELECT BoQHexIndex, BoQLabel, BoQDataMemo FROM UndoRedoBuffer.BoQ WHERE BoQHexIndex LIKE @Prefix ORDER BY BoQHexIndex", Estimate.P("@Prefix", prefix & "%"))
                For Each r As DataRow In dt.Rows
                    Dim key = CStr(r("BoQHexIndex"))
                    Dim id As Integer
                    If key.Length < 3 OrElse Not Integer.TryParse(key.Substring(1, 2), id) Then Continue For
                    Dim existing = image.Buffers.FirstOrDefault(Function(x) x.BufferID = id)
                    If existing IsNot Nothing Then
                        existing.NumberOfRows += 1
                        Continue For
                    End If
                    Dim b As New BufferImage.BuffImage With {.BufferID = id, .TaskIndex = key, .NumberOfRows = 1, .BufferReference = CStr(If(IsDBNull(r("BoQLabel")), "", r("BoQLabel")))}
                    Dim memo = TryCast(r("BoQDataMemo"), Byte())
                    If memo IsNot Nothing Then
                        Try
                            Dim ti = BlobManager.GetBoqTaskImage(memo)
                            If ti IsNot Nothing AndAlso ti.BoQTaskBuffer IsNot Nothing AndAlso ti.BoQTaskBuffer.Length > 0 Then b.BufferDescription = ti.BoQTaskBuffer(0).Description
                        Catch
                        End Try
                    End If
                    image.Buffers.Add(b)
                Next
            Else
                Dim version = If(attached, 0, -1)
                Dim dt = Estimate.GetDataTable("SELECT m.TaskIndex, COUNT(*) AS NumberOfRows, " &
                                               "(SELECT f.Description FROM " & schema & ".Minutes f WHERE f.ProgressStatementItBelongs = @Version AND f.TaskIndex = m.TaskIndex ORDER BY f.LineNumber LIMIT 1) AS Description, " &
                                               "(SELECT f.Reference FROM " & schema & ".Minutes f WHERE f.ProgressStatementItBelongs = @Version AND f.TaskIndex = m.TaskIndex ORDER BY f.LineNumber LIMIT 1) AS Reference " &
                                               "FROM " & schema & ".Minutes m WHERE m.ProgressStatementItBelongs = @Version AND m.TaskIndex LIKE 'w%' GROUP BY m.TaskIndex ORDER BY m.TaskIndex",
                                               Estimate.P("@Version", version))
                For Each r As DataRow In dt.Rows
                    Dim key = CStr(r("TaskIndex"))
                    Dim id As Integer
                    If key.Length < 9 OrElse Not Integer.TryParse(key.Substring(1, 8), id) Then Continue For
                    image.Buffers.Add(New BufferImage.BuffImage With {.BufferID = id, .TaskIndex = key, .NumberOfRows = CInt(r("NumberOfRows")),
                                      .BufferDescription = CStr(If(IsDBNull(r("Description")), "", r("Description"))),
                                      .BufferReference = CStr(If(IsDBNull(r("Reference")), "", r("Reference")))})
                Next
            End If
            Return image
        End Function

#End Region

#Region "Gantt"

        ' The data of a Gantt task are mirrored in its properties (shown as columns of the Gantt grid,
        ' kept with the Gantt): StartDate, EndDate, Duration (days), PercentDone. The grid edits the task.

        ''' <summary>Writes the dates, the duration and the progress of a task into its properties.</summary>
        Public Shared Sub GanttToProperties(ByVal Task As Ixdaza.Gantt.TaskItem)
            If Task Is Nothing Then Return
            Task.SetProperty("StartDate", Task.StartDate)
            Task.SetProperty("EndDate", Task.EndDate)
            Task.SetProperty("Duration", Math.Round(Task.DurationDays, 4))
            Task.SetProperty("PercentDone", Task.PercentDone)
        End Sub

        ''' <summary>
        ''' After an edit in the Gantt grid: the properties of the edited row go to the task (in the
        ''' classic view the row edited may be another item than the task), its mirror follows its
        ''' edited data, and the estimate must be saved.
        ''' </summary>
        Public Shared Sub GanttFromProperties(ByVal EditedItem As Ixdaza.Gantt.GanttItem, ByVal Task As Ixdaza.Gantt.TaskItem, ByVal Estimate As Estimate)
            If Task Is Nothing Then Return
            If EditedItem IsNot Nothing AndAlso EditedItem IsNot Task Then
                For Each kvp In EditedItem.Properties.ToList()
                    Task.SetProperty(kvp.Key, kvp.Value)
                Next
            End If
            GanttToProperties(Task)
            If Estimate IsNot Nothing Then Estimate.MustBeSaved = True
        End Sub

        ''' <summary>Marks a task as a hammock task (its dates follow the tasks it is bound to).</summary>
        Public Shared Sub SetTaksAsHammock(ByVal Task As Ixdaza.Gantt.TaskItem)
            If Task Is Nothing Then Return
            Task.SetProperty("IsHammock", "x")
            If Task.GetProperty("TasksWhichHammockIsBoundTo") Is Nothing Then Task.SetProperty("TasksWhichHammockIsBoundTo", "")
            Task.ASAP = False
        End Sub

        ''' <summary>Mirrors the data of every task of the Gantt of the estimate into its properties.</summary>
        Public Shared Sub AdaptAllGanttProperties(ByVal Estimate As Estimate)
            If Estimate Is Nothing OrElse Estimate.Gantt1 Is Nothing Then Return
            For Each task In Estimate.Gantt1.Tasks
                GanttToProperties(task)
            Next
        End Sub

#End Region

#Region "Controls of the ribbon"

        ''' <summary>
        ''' The visibility of the controls of the main window per context, read from the workbook
        ''' given (in the program folder or its Resources folder): first row = names of the
        ''' ControlInfo fields, first column = the name of the control. Empty when there is no such file.
        ''' </summary>
        Public Function LoadControlInfo(ByVal FileName As String) As Dictionary(Of String, ControlInfo)
            Dim result As New Dictionary(Of String, ControlInfo)(StringComparer.OrdinalIgnoreCase)
            Dim folder = Path.GetDirectoryName(GetQdvApplicationExecutablePath())
            Dim file As String = ""
            For Each candidate In {Path.Combine(folder, FileName), Path.Combine(folder, "Resources", FileName), Path.Combine(GetUserPath(), FileName)}
                If IO.File.Exists(candidate) Then file = candidate : Exit For
            Next
            If file = "" Then Return result
            Try
                Dim wb = Factory.GetWorkbook(file)
                Dim ws = wb.Worksheets(0)
                Dim used = ws.UsedRange
                Dim fields As New Dictionary(Of Integer, FieldInfo)
                For c = 1 To used.ColumnCount - 1
                    Dim f = GetType(ControlInfo).GetField(ws.Cells(0, c).Text.Trim(), BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                    If f IsNot Nothing Then fields(c) = f
                Next
                For r = 1 To used.RowCount - 1
                    Dim name = ws.Cells(r, 0).Text.Trim()
                    If name = "" OrElse result.ContainsKey(name) Then Continue For
                    Dim info As New ControlInfo
                    For Each kvp In fields
                        Dim text = ws.Cells(r, kvp.Key).Text
                        If kvp.Value.FieldType.IsEnum Then
                            Dim n As Integer
                            If Integer.TryParse(text, n) Then
                                kvp.Value.SetValue(info, [Enum].ToObject(kvp.Value.FieldType, n))
                            ElseIf text <> "" Then
                                Try
                                    kvp.Value.SetValue(info, [Enum].Parse(kvp.Value.FieldType, text, True))
                                Catch
                                End Try
                            End If
                        ElseIf kvp.Value.FieldType Is GetType(Boolean) Then
                            kvp.Value.SetValue(info, text = "1" OrElse text.Equals("x", StringComparison.OrdinalIgnoreCase) OrElse text.Equals("true", StringComparison.OrdinalIgnoreCase))
                        ElseIf kvp.Value.FieldType Is GetType(String) Then
                            kvp.Value.SetValue(info, text)
                        End If
                    Next
                    result.Add(name, info)
                Next
                wb.Close()
            Catch ex As Exception
                WriteToLog("LoadControlInfo " & file & ": " & ex.Message)
            End Try
            Return result
        End Function

#End Region

#Region "Versions of files"

        ''' <summary>The version of the files this API writes (estimates, glossaries), as a whole number: 288 for 288.06.</summary>
        Public Shared Function GetAPIVersion() As Integer
            Return CInt(Math.Floor(Estimate.EstimateFileVersion))
        End Function

        ''' <summary>The full version of the files this API writes (288.06).</summary>
        Public Shared Function GetFullAPIVersion() As Decimal
            Return Estimate.EstimateFileVersion
        End Function

        ''' <summary>Brings an estimate (or a glossary, which is an estimate file) to the tables of this version. True when done.</summary>
        Public Shared Function UpgradeEstimateOrGlossary(ByVal FileName As String) As Boolean
            If Not File.Exists(FileName) Then Return False
            Dim es As New Estimate(SingleAPI())
            Try
                es.EstimateConnection = New SQLiteConnection(Estimate.ConnectionStringFor(FileName))
                es.EstimateConnection.Open()
                es.UpgradeTables()
                Return True
            Catch ex As Exception
                WriteToLog("UpgradeEstimateOrGlossary " & FileName & ": " & ex.Message)
                Return False
            Finally
                If es.EstimateConnection IsNot Nothing Then es.EstimateConnection.Close()
            End Try
        End Function

        ''' <summary>
        ''' Marks an estimate as written for an older version of the program (286.05, 288.06...):
        ''' the tables of these versions are those of this one less some columns, which the older
        ''' versions ignore, so only the version number stored changes. True when done.
        ''' </summary>
        Public Shared Function DowngradeToEstimateFileVersion(ByVal Connection As SQLiteConnection, ByVal VersionToSaveTo As Decimal, ByVal Estimate As Estimate, ByVal MacroContainer As Object) As Boolean
            If Connection Is Nothing OrElse VersionToSaveTo <= 0 Then Return False
            Try
                Using cmd As New SQLiteCommand("PRAGMA user_version = " & CInt(VersionToSaveTo * 100).ToString(Globalization.CultureInfo.InvariantCulture), Connection)
                    cmd.ExecuteNonQuery()
                End Using
                Return True
            Catch ex As Exception
                WriteToLog("DowngradeToEstimateFileVersion: " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>The version of the tables of a management database this program writes.</summary>
        Public Const ManagementDatabaseVersion As Integer = 7

        ''' <summary>
        ''' Brings a management database (tables Estimates, XtendedTableValues, Settings, ...) to the
        ''' latest version: the missing tables and columns are added, the version stored in Settings
        ''' (Title DBVersion) is raised. True when something was upgraded (False for a database already
        ''' at the latest version, or when the upgrade failed).
        ''' </summary>
        Public Shared Function UpgradeManagementToolsToLatestVersion(ByVal Connection As SQLiteConnection, ByVal VersionDB As Integer, ByVal Progress As Object) As Boolean
            If VersionDB >= ManagementDatabaseVersion Then Return False
            Dim wasClosed = Connection.State <> ConnectionState.Open
            If wasClosed Then Connection.Open()
            Try
                Using tr = Connection.BeginTransaction(), cmd As New SQLiteCommand("", Connection, tr)
                    Dim run = Sub(sql As String)
                                  cmd.CommandText = sql
                                  cmd.ExecuteNonQuery()
                              End Sub
                    Dim columnsOf = Function(table As String) As HashSet(Of String)
                                        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                                        cmd.CommandText = "PRAGMA table_info([" & table & "])"
                                        Using rd = cmd.ExecuteReader()
                                            While rd.Read()
                                                names.Add(CStr(rd("name")))
                                            End While
                                        End Using
                                        Return names
                                    End Function
                    run("CREATE TABLE IF NOT EXISTS [Settings] ([RowID] integer PRIMARY KEY NOT NULL, [Title] text NOT NULL default '',[Value] text NOT NULL default '')")
                    run("CREATE TABLE IF NOT EXISTS [Permissions] ([RowID] integer PRIMARY KEY NOT NULL, [Key] text NOT NULL default '',[Value] text NOT NULL default '')")
                    run("CREATE TABLE IF NOT EXISTS [Filters] ([RowID] integer PRIMARY KEY NOT NULL, [Title] text NOT NULL default '',[Value] text NOT NULL default '')")
                    run("CREATE TABLE IF NOT EXISTS [ProfileReport] ([RowID] integer PRIMARY KEY NOT NULL, [Name] text NOT NULL default '',[FilePath] text NOT NULL default '')")
                    run("CREATE TABLE IF NOT EXISTS [XtendedFieldValues] ([RowID] integer PRIMARY KEY NOT NULL, [GUID] text NOT NULL default '', [ParentGUID] text NOT NULL default '', " &
                        "[RowIDInNames] integer default 0 NOT NULL, [BelongsToID] integer default 0 NOT NULL, [NumericValue] double NOT NULL default 0, [TextValue] text default '', [Anydocument] blob)")
                    run("CREATE INDEX IF NOT EXISTS XtendedFV_combined On XtendedFieldValues (GUID, RowIDInNames, ParentGUID)")
                    run("CREATE TABLE IF NOT EXISTS Environ (RowID integer PRIMARY KEY, ID nchar(60) DEFAULT '' NOT NULL, ProgressStatementItBelongs tinyint DEFAULT 0 NOT NULL, " &
                        "FileName nvarchar(260) DEFAULT '' NOT NULL, BinaryData blob)")
                    run("CREATE UNIQUE INDEX IF NOT EXISTS IX_Environ_ID ON Environ (ProgressStatementItBelongs, ID)")
                    Dim tableColumns As New Dictionary(Of String, String()) From {
                        {"XtendedTableValues", {"TabPosition integer DEFAULT 0 NOT NULL", "Belongsto text default '' NOT NULL", "Color integer DEFAULT 0 NOT NULL",
                                                "ParentTabId integer DEFAULT 0 NOT NULL", "Zoom integer DEFAULT 100 NOT NULL", "FreezeColumn integer NOT NULL DEFAULT 0",
                                                "FreezeRow integer NOT NULL DEFAULT 0", "SortColumn integer NOT NULL DEFAULT 0", "SortOrder integer NOT NULL DEFAULT 0"}},
                        {"Estimates", {"Projectver integer DEFAULT 0", "EstimateNumber text default ''", "EstimatedPrice double NOT NULL default 0", "Price double NOT NULL default 0",
                                       "Currency text default ''", "BoundDateTime REAL NOT NULL default 0", "PostponedDateTime REAL NOT NULL default 0", "State integer NOT NULL default 0",
                                       "Title text default ''", "Comment text default ''", "Lastqdvpath text default ''"}}}
                    For Each kvp In tableColumns
                        Dim existing = columnsOf(kvp.Key)
                        If existing.Count = 0 Then Continue For
                        For Each columnDef In kvp.Value
                            If Not existing.Contains(columnDef.Split(" "c)(0)) Then run("ALTER TABLE [" & kvp.Key & "] ADD COLUMN " & columnDef)
                        Next
                    Next
                    Dim estimates = columnsOf("Estimates")
                    If estimates.Count > 0 Then
                        For i = 1 To 20
                            If Not estimates.Contains("DatabaseRow" & i) Then run("ALTER TABLE [Estimates] ADD COLUMN [DatabaseRow" & i & "] text NOT NULL default ''")
                        Next
                    End If
                    run("DELETE FROM Settings WHERE Title = 'DBVersion'")
                    cmd.CommandText = "INSERT INTO Settings (Title, Value) VALUES ('DBVersion', @Version)"
                    cmd.Parameters.AddWithValue("@Version", ManagementDatabaseVersion.ToString(Globalization.CultureInfo.InvariantCulture))
                    cmd.ExecuteNonQuery()
                    tr.Commit()
                End Using
                Return True
            Catch ex As Exception
                WriteToLog("UpgradeManagementToolsToLatestVersion: " & ex.Message)
                Return False
            Finally
                If wasClosed Then Connection.Close()
            End Try
        End Function

#End Region

#Region "Tools"

        ''' <summary>
        ''' Starts the converter of the program (LorsaTroConverter.exe beside the program) on an
        ''' estimate: the context, the estimate, the file to import and the file describing the
        ''' estimate (an EstimateDTO, may be Nothing) are its arguments.
        ''' </summary>
        Public Shared Sub OpenConverter(ByVal ContextName As String, ByVal EstimateFile As String, ByVal FileToImport As String, ByVal DtoFile As String)
            Dim folder = Path.GetDirectoryName(GetQdvApplicationExecutablePath())
            Dim exe = {"LorsaTroConverter.exe", "QDVConverter.exe"}.Select(Function(n) Path.Combine(folder, n)).FirstOrDefault(Function(p) File.Exists(p))
            If exe Is Nothing Then
                MsgBox("The converter is not installed (LorsaTroConverter.exe in " & folder & ").", MsgBoxStyle.Exclamation)
                Return
            End If
            Dim quote = Function(s As String) """" & If(s, "").Replace("""", "") & """"
            Process.Start(New ProcessStartInfo(exe, String.Join(" ", {quote(ContextName), quote(EstimateFile), quote(FileToImport), quote(DtoFile)})) With {.UseShellExecute = False})
        End Sub

        ''' <summary>
        ''' Hides and shows rows and columns of a sheet by their markers: a row holding a cell
        ''' "HIDEROW" (or "{HIDEROW}") is hidden, "SHOWROW" shown; a column holding "HIDECOLUMN" is
        ''' hidden, "SHOWCOLUMN" shown. With ShowAll everything is shown first. The sheet is
        ''' unprotected meanwhile (Password) and protected again when it was or when Protect is set;
        ''' SelectCell ("A1") is selected at the end when given.
        ''' </summary>
        Public Shared Sub ShowHideRowsAndColumns(ByVal Sheet As IWorksheet, ByVal Password As String, ByVal EvaluateMarkers As Boolean, ByVal ShowAll As Boolean,
                                                 ByVal HideEmptyRows As Boolean, ByVal SelectCell As String, ByVal Protect As Boolean)
            If Sheet Is Nothing Then Return
            Dim wasProtected = Sheet.ProtectContents
            If wasProtected Then Sheet.Unprotect(Password)
            Try
                Dim used = Sheet.UsedRange
                If ShowAll Then
                    used.EntireRow.Hidden = False
                    used.EntireColumn.Hidden = False
                End If
                If EvaluateMarkers Then
                    For r = 0 To used.RowCount - 1
                        Dim hideRow As Boolean? = Nothing
                        Dim empty = True
                        For c = 0 To used.ColumnCount - 1
                            Dim text = used(r, c).Text
                            If text <> "" Then empty = False
                            Select Case text.Trim("{"c, "}"c).ToUpperInvariant()
                                Case "HIDEROW" : hideRow = True
                                Case "SHOWROW" : hideRow = False
                                Case "HIDECOLUMN" : used(r, c).EntireColumn.Hidden = True
                                Case "SHOWCOLUMN" : used(r, c).EntireColumn.Hidden = False
                            End Select
                        Next
                        If HideEmptyRows AndAlso empty Then hideRow = True
                        If hideRow.HasValue Then used(r, 0).EntireRow.Hidden = hideRow.Value
                    Next
                End If
                If Not String.IsNullOrEmpty(SelectCell) Then
                    Try
                        Sheet.Range(SelectCell).Select()
                    Catch
                    End Try
                End If
            Finally
                If wasProtected OrElse Protect Then Sheet.Protect(Password)
            End Try
        End Sub

#End Region

    End Class

End Namespace
