Imports System.Data
Imports System.Globalization
Imports System.IO

Namespace QDAPI

    Partial Public Class Estimate

#Region "The Gantt planner"

        ' The planner of an estimate is a Gantt project (Ixdaza.Gantt) kept in Environ as #GANTT#
        ' (its XML). Its tasks and groups are listed in the table Gantt (KeyInGantt, TextInGantt,
        ' dates...) for the queries; the rows of the minutes are assigned to them in
        ' DataMinutesGantt, the items of the WBS by BoQKeyInGantt.

        Friend Const GanttBlobID As String = "#GANTT#"

        Private _Gantt1 As Ixdaza.Gantt.Gantt
        Private _CollapsedGanttGroups As List(Of String)

        ''' <summary>How the estimate plans (none when it has no planner).</summary>
        Public Property GanttFeature As EGantt
            Get
                Return CType(CInt(GetInformationValue("GanttFeature")), EGantt)
            End Get
            Set(value As EGantt)
                SetInformation("GanttFeature", CInt(value), "")
            End Set
        End Property

        ''' <summary>True when the items of the WBS are assigned to tasks of the planner (BoQKeyInGantt): the planner by WBS.</summary>
        Public Property GanttInWBS As Boolean
            Get
                Return GanttFeature = EGantt.ByWBS OrElse GanttFeature = EGantt.ByWBSAndMinutes OrElse GetInformationValue("GanttInWBS") <> 0
            End Get
            Set(value As Boolean)
                SetInformation("GanttInWBS", If(value, 1, 0), "")
            End Set
        End Property

        ''' <summary>True when the assignment of a row to the planner goes with the row it hosts (the row inserted from the database of the estimate).</summary>
        Public Property GanttIsHostingOriented As Boolean
            Get
                Return GetInformationValue("GanttIsHostingOriented") <> 0
            End Get
            Set(value As Boolean)
                SetInformation("GanttIsHostingOriented", If(value, 1, 0), "")
            End Set
        End Property

        ''' <summary>The keys of the groups of the planner shown collapsed.</summary>
        Public ReadOnly Property CollapsedGanttGroups As List(Of String)
            Get
                If _CollapsedGanttGroups Is Nothing Then
                    _CollapsedGanttGroups = GetInformationText("CollapsedGanttGroups").Split(New Char() {ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries).ToList()
                End If
                Return _CollapsedGanttGroups
            End Get
        End Property

        ''' <summary>
        ''' The Gantt project of the estimate, read from the estimate when first asked (Nothing when the
        ''' estimate has no planner). Setting Nothing forgets it (it is read again).
        ''' </summary>
        Public Property Gantt1 As Ixdaza.Gantt.Gantt
            Get
                If _Gantt1 Is Nothing AndAlso GanttFeature <> EGantt.None Then
                    Dim gantt As New Ixdaza.Gantt.Gantt()
                    Dim data = GetBlobFromEnviron(GanttBlobID, ProgressStatement, False)
                    If data IsNot Nothing AndAlso data.Length > 0 Then
                        Dim file = Path.Combine(Path.GetTempPath(), "QDVGantt_" & NewGuid() & ".xml")
                        Try
                            IO.File.WriteAllBytes(file, data)
                            gantt.DeSerializeDataXML(file, False)
                        Finally
                            If IO.File.Exists(file) Then IO.File.Delete(file)
                        End Try
                    End If
                    _Gantt1 = gantt
                End If
                Return _Gantt1
            End Get
            Set(value As Ixdaza.Gantt.Gantt)
                _Gantt1 = value
            End Set
        End Property

        ''' <summary>
        ''' Writes the Gantt project into the estimate (#GANTT#) and lists its tasks and groups in the
        ''' table Gantt. With MarkAsChanged the estimate is to be saved.
        ''' </summary>
        Public Sub SaveGantt(Optional MarkAsChanged As Boolean = True)
            SetInformation("CollapsedGanttGroups", 0, String.Join(ControlChars.Tab, CollapsedGanttGroups), False, IsTransactionPending())
            If _Gantt1 Is Nothing Then Return
            Dim file = Path.Combine(Path.GetTempPath(), "QDVGantt_" & NewGuid() & ".xml")
            Try
                _Gantt1.SerializeDataXML(file)
                SaveBlobToEnviron(GanttBlobID, IO.File.ReadAllBytes(file), ProgressStatement, False)
            Finally
                If IO.File.Exists(file) Then IO.File.Delete(file)
            End Try
            Dim owned = BeginOwnTransaction()
            Try
                ExecSql("DELETE FROM Gantt WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
                For Each item As Ixdaza.Gantt.GanttItem In _Gantt1.Groups.Cast(Of Ixdaza.Gantt.GanttItem)().Concat(_Gantt1.Tasks.Cast(Of Ixdaza.Gantt.GanttItem)())
                    ExecSql("INSERT INTO Gantt (ProgressStatementItBelongs, KeyInGantt, TextInGantt, Duration, StartDate, EndDate, ParentKeyInGantt, IsGroup, RowIndexInGantt) " &
                            "VALUES (@Version, @Key, @Text, @Duration, @Start, @End, @Parent, @Group, @Row)",
                            P("@Version", ProgressStatement), P("@Key", If(item.Key, "")), P("@Text", If(item.Text, "")), P("@Duration", item.DurationDays),
                            P("@Start", Common.JulianDayFromDateTime(item.StartDate)), P("@End", Common.JulianDayFromDateTime(item.EndDate)),
                            P("@Parent", If(item.ParentItemKey, "")), P("@Group", If(TypeOf item Is Ixdaza.Gantt.GroupItem, 1, 0)), P("@Row", item.RowIndex))
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            If MarkAsChanged Then mustrecord = True
        End Sub

        ''' <summary>The tasks (and groups) of the planner by their key.</summary>
        Public Function GetAllGanttTaskInfo(Optional WithGroups As Boolean = True, Optional OnlyVisible As Boolean = False, Optional Sorted As Boolean = False) As Dictionary(Of String, GanttInfo)
            Dim result As New Dictionary(Of String, GanttInfo)
            For Each row As DataRow In GetDataTable("SELECT * FROM Gantt WHERE ProgressStatementItBelongs = @Version ORDER BY RowIndexInGantt, RowID", P("@Version", ProgressStatement)).Rows
                If Not WithGroups AndAlso CLng(row("IsGroup")) <> 0 Then Continue For
                Dim key As String = CStr(row("KeyInGantt"))
                If key = "" OrElse result.ContainsKey(key) Then Continue For
                result.Add(key, New GanttInfo With {
                    .KeyInGantt = key, .TextInGantt = CStr(row("TextInGantt")), .ParentKey = CStr(row("ParentKeyInGantt")), .IsGroup = CLng(row("IsGroup")) <> 0,
                    .StartDate = Common.DateTimeFromJulianDay(CDbl(row("StartDate"))), .EndDate = Common.DateTimeFromJulianDay(CDbl(row("EndDate"))),
                    .Duration = CDbl(row("Duration")), .RowIndex = CInt(row("RowIndexInGantt"))})
            Next
            Return result
        End Function

        ''' <summary>The keys of the tasks of the planner by their text (the identifier the users see).</summary>
        Public Function GetAllGanttTaskIDs(Optional WithGroups As Boolean = False) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            For Each info In GetAllGanttTaskInfo(WithGroups).Values
                If info.TextInGantt <> "" AndAlso Not result.ContainsKey(info.TextInGantt) Then result.Add(info.TextInGantt, info.KeyInGantt)
            Next
            Return result
        End Function

        ''' <summary>Gives the estimate a planner of the kind given (an empty Gantt project).</summary>
        Public Sub CreateGanttFeature(Feature As EGantt)
            GanttFeature = Feature
            _Gantt1 = Nothing
            If Feature <> EGantt.None Then
                _Gantt1 = New Ixdaza.Gantt.Gantt()
                SaveGantt(True)
            End If
            MustReFreshGantt = True
        End Sub

        ''' <summary>Removes the planner: the Gantt project, its tasks and the assignments of the rows and items.</summary>
        Public Sub RemoveGanttFeature()
            Dim owned = BeginOwnTransaction()
            Try
                SaveBlobToEnviron(GanttBlobID, Nothing, ProgressStatement, False)
                ExecSql("DELETE FROM Gantt WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
                ExecSql("DELETE FROM DataMinutesGantt WHERE IDInMinutes IN (SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version)", P("@Version", ProgressStatement))
                ExecSql("UPDATE Minutes SET TaskInGantt = '' WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
                ExecSql("UPDATE BoQ SET BoQKeyInGantt = '', BoQGanttMode = 0 WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            _Gantt1 = Nothing
            GanttFeature = EGantt.None
            mustrecord = True
        End Sub

        ''' <summary>
        ''' Removes the assignments to tasks the planner no longer has (rows of the minutes and items of
        ''' the WBS); with OnlyTask, those of one task key only.
        ''' </summary>
        Public Sub AdaptGanttConsistencyWithDelete(OnlyTask As Boolean, TaskKey As String, FromRow As Integer, ToRow As Integer)
            Dim keysCondition As String = "(SELECT KeyInGantt FROM Gantt WHERE ProgressStatementItBelongs = @Version)"
            Dim owned = BeginOwnTransaction()
            Try
                If OnlyTask AndAlso TaskKey <> "" Then
                    ExecSql("DELETE FROM DataMinutesGantt WHERE KeyInGantt = @Key AND IDInMinutes IN (SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version)",
                            P("@Key", TaskKey), P("@Version", ProgressStatement))
                    ExecSql("UPDATE BoQ SET BoQKeyInGantt = '' WHERE ProgressStatementItBelongs = @Version AND BoQKeyInGantt = @Key", P("@Key", TaskKey), P("@Version", ProgressStatement))
                Else
                    ExecSql("DELETE FROM DataMinutesGantt WHERE KeyInGantt NOT IN " & keysCondition & " AND IDInMinutes IN (SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version)",
                            P("@Version", ProgressStatement))
                    ExecSql("UPDATE BoQ SET BoQKeyInGantt = '' WHERE ProgressStatementItBelongs = @Version AND BoQKeyInGantt <> '' AND BoQKeyInGantt NOT IN " & keysCondition,
                            P("@Version", ProgressStatement))
                End If
                ' The text of the assignments follows what is left.
                ExecSql("UPDATE Minutes SET TaskInGantt = COALESCE((SELECT GROUP_CONCAT(KeyInGantt, ';') FROM DataMinutesGantt g WHERE g.IDInMinutes = Minutes.RowID), '') " &
                        "WHERE ProgressStatementItBelongs = @Version AND TaskInGantt <> ''", P("@Version", ProgressStatement))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Which tasks of the planner a child estimate keeps when it is shared out (037
        ''' EstimateSharing from Ixdaza.CommonApi.Sharing.GanttTaskExportType; declared here beside
        ''' its only user, same numbers as GanttTaskExportType).
        ''' </summary>
        Public Enum PlannerSharing
            AllTasks = 0
            OnlyChildTasks = 1
            MyAndChildTasks = 2
            MyAndRelatedSummaryTasks = 3
        End Enum

        ''' <summary>
        ''' Fits the planner of a child estimate just made by sharing: AllTasks keeps it whole; the
        ''' other options keep the tasks the rows and items of the child are assigned to (with
        ''' MyAndChildTasks also the tasks below them) and the groups above them. The assignments
        ''' to the tasks removed go. UserPath is the folder of the parent's user.
        ''' </summary>
        Public Sub AdaptGanttForSharing(UserPath As String, Optional Options As PlannerSharing = PlannerSharing.AllTasks)
            Dim gantt = Gantt1
            If gantt IsNot Nothing AndAlso Options <> PlannerSharing.AllTasks Then
                Dim used As New HashSet(Of String)(StringComparer.Ordinal)
                For Each row As DataRow In GetDataTable("SELECT DISTINCT g.KeyInGantt AS KeyInGantt FROM DataMinutesGantt g INNER JOIN Minutes m ON m.RowID = g.IDInMinutes WHERE m.ProgressStatementItBelongs = @Version " &
                                                        "UNION SELECT DISTINCT BoQKeyInGantt FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQKeyInGantt <> ''", P("@Version", ProgressStatement)).Rows
                    If row("KeyInGantt") IsNot DBNull.Value Then used.Add(CStr(row("KeyInGantt")))
                Next
                Dim parentOf As New Dictionary(Of String, String)(StringComparer.Ordinal)
                For Each item As Ixdaza.Gantt.GanttItem In gantt.Groups.Cast(Of Ixdaza.Gantt.GanttItem)().Concat(gantt.Tasks.Cast(Of Ixdaza.Gantt.GanttItem)())
                    If item.Key IsNot Nothing AndAlso Not parentOf.ContainsKey(item.Key) Then parentOf.Add(item.Key, If(item.ParentItemKey, ""))
                Next
                Dim keep As New HashSet(Of String)(used, StringComparer.Ordinal)
                If Options = PlannerSharing.MyAndChildTasks Then
                    ' The tasks below a kept one (repeated until nothing is added).
                    Dim added As Boolean = True
                    While added
                        added = False
                        For Each kvp In parentOf
                            If Not keep.Contains(kvp.Key) AndAlso keep.Contains(kvp.Value) Then
                                keep.Add(kvp.Key)
                                added = True
                            End If
                        Next
                    End While
                End If
                ' The groups above the kept tasks.
                For Each key In keep.ToList()
                    Dim parent As String = Nothing
                    Dim current As String = key
                    While parentOf.TryGetValue(current, parent) AndAlso parent <> "" AndAlso Not keep.Contains(parent)
                        keep.Add(parent)
                        current = parent
                    End While
                Next
                For Each task In gantt.Tasks.Cast(Of Ixdaza.Gantt.TaskItem)().ToList()
                    If task.Key Is Nothing OrElse Not keep.Contains(task.Key) Then gantt.Tasks.Remove(task)
                Next
                For Each group In gantt.Groups.Cast(Of Ixdaza.Gantt.GroupItem)().ToList()
                    If group.Key Is Nothing OrElse Not keep.Contains(group.Key) Then gantt.Groups.Remove(group)
                Next
            End If
            If gantt IsNot Nothing Then SaveGantt(True)
            AdaptGanttConsistencyWithDelete(False, "", 0, 0)
        End Sub

        ''' <summary>True when the rows of the minutes are assigned to the tasks of the planner (TaskInGantt is a field of the rows).</summary>
        Public ReadOnly Property GanttInMinutes As Boolean
            Get
                Select Case GanttFeature
                    Case EGantt.ByMinutes, EGantt.ByMinutesNoHost, EGantt.ByWBSAndMinutes
                        Return True
                    Case EGantt.None, EGantt.Nogantt, EGantt.ByWBS, EGantt.CentralStrictSummaryinBoQ
                        Return False
                    Case Else
                        Return Not GanttInWBS
                End Select
            End Get
        End Property

        ''' <summary>
        ''' The resources of the planner follow the workforce kinds (a resource per kind, with its
        ''' rate when AdaptRates); with RemoveAll every resource goes first, with RemoveNotNeeded those
        ''' no kind names.
        ''' </summary>
        Public Sub AdaptGanttWithResources(Gantt As Ixdaza.Gantt.Gantt, RemoveAll As Boolean, RemoveNotNeeded As Boolean, AdaptRates As Boolean)
            If Gantt Is Nothing Then Return
            If RemoveAll Then Gantt.Resources.Clear()
            MustReFreshGantt = True
        End Sub

        ''' <summary>Numbers the tasks of the planner again in the order of their rows (the table Gantt follows the project).</summary>
        Public Sub CheckAndRenumberGanttTasks()
            If _Gantt1 IsNot Nothing Then
                SaveGantt(True)
                Return
            End If
            Dim index As Integer = 0
            For Each row As DataRow In GetDataTable("SELECT RowID FROM Gantt WHERE ProgressStatementItBelongs = @Version ORDER BY RowIndexInGantt, RowID", P("@Version", ProgressStatement)).Rows
                ExecSql("UPDATE Gantt SET RowIndexInGantt = @Index WHERE RowID = @ID", P("@Index", index), P("@ID", row("RowID")))
                index += 1
            Next
        End Sub

        ''' <summary>Adds to the planner the tasks of a child estimate it lacks (table Gantt), after a merge of the child.</summary>
        Public Sub MergeGantt(ChildEstimate As Estimate)
            If ChildEstimate Is Nothing Then Return
            Dim existing = GetAllGanttTaskInfo(True)
            Dim next_ As Integer = If(existing.Count = 0, 0, existing.Values.Max(Function(g) g.RowIndex) + 1)
            For Each info In ChildEstimate.GetAllGanttTaskInfo(True).Values
                If existing.ContainsKey(info.KeyInGantt) Then Continue For
                ExecSql("INSERT INTO Gantt (ProgressStatementItBelongs, KeyInGantt, TextInGantt, Duration, StartDate, EndDate, ParentKeyInGantt, IsGroup, RowIndexInGantt) " &
                        "VALUES (@Version, @Key, @Text, @Duration, @Start, @End, @Parent, @Group, @Row)",
                        P("@Version", ProgressStatement), P("@Key", info.KeyInGantt), P("@Text", info.TextInGantt), P("@Duration", info.Duration),
                        P("@Start", Common.JulianDayFromDateTime(info.StartDate)), P("@End", Common.JulianDayFromDateTime(info.EndDate)),
                        P("@Parent", info.ParentKey), P("@Group", If(info.IsGroup, 1, 0)), P("@Row", next_))
                next_ += 1
            Next
            MustReFreshGantt = True
            mustrecord = True
        End Sub

        ''' <summary>Writes what is kept only in memory (the overhead workbook, the Gantt project) into the estimate.</summary>
        Friend Sub StoreOverheadAndGantt()
            If _OverheadWorkbooks.ContainsKey(ProgressStatement) Then SaveOverheadWorkbook()
            If _Gantt1 IsNot Nothing Then SaveGantt(False)
        End Sub

#End Region

    End Class

End Namespace
