' Assigns row positions to the groups and tasks of a Gantt chart. It copies their keys, parent
' keys and sort values into a temporary SQLite table, then walks the hierarchy depth-first from
' the root items. In the default mode, siblings are ordered by start date, end date and the index
' left by the previous arrangement; in WBS mode they are ordered by a numeric PositionOnScreen
' property. AutoArrangeRows fills the table and selects the roots, and the recursive AddItem
' numbers each item and queries its children through the shared command, adapter and dictionary
' fields.
Imports Ixdaza.Gantt
Imports Ixdaza.Gantt.LayoutLogic
Imports QDAPI

Namespace Quick_Devis.NET
Public Class MyLayoutLogic : Inherits LayoutLogicStandard

    Dim RowIndex As Integer = 0
    ''' <summary>
    ''' Running count of every item visited, visible or not, saved into each item's Tag so that the
    ''' next arrangement reuses it as OldIndex to keep tied items in their earlier order.
    ''' </summary>
    Dim MyIndex As Integer = 0
    Dim Gantt1 As Gantt
    Private estimate As QDAPI.Estimate
    Dim AllItems As Dictionary(Of String, GanttItem)
    ''' <summary>
    ''' Shared by AutoArrangeRows and the recursive AddItem; the parameters added once stay attached
    ''' to the command while its CommandText switches between insert and select.
    ''' </summary>
    Dim cmd As SQLite.SQLiteCommand
    Dim da As SQLite.SQLiteDataAdapter
    Friend BehavesAsAWBSInsteadOfAWaterfall As Boolean = False
    ''' <summary>
    ''' Copied from the constructor argument; the sorting code reads only this flag, so changing the
    ''' Friend field afterwards does not switch the sort mode.
    ''' </summary>
    Dim PlannerIsShownAsAWBS = False
    Dim DecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    'Cette routine convertit les séparateurs décimaux (, ou . selon les paramètres linguistiques de l'utilisateur) 
    'en code national quel que soit le paramétrage du format
    Private Function AdaptDotToSeparator(ByVal PositionOnScreen As String) As String
        ' Example: with a comma decimal separator, "2.5" becomes "2,5", which IsNumeric and CDbl
        ' then read as 2.5 under the current culture.
        Return PositionOnScreen.Replace(".", DecimalSeparator)
    End Function
    Public Sub New(ByVal Gantt As Gantt, ByVal estimate As QDAPI.Estimate, BehavesAsAWBSInsteadOfAWaterfall As Boolean)
        MyBase.New(Gantt)
        Gantt1 = Gantt
        Me.estimate = estimate
        Me.BehavesAsAWBSInsteadOfAWaterfall = BehavesAsAWBSInsteadOfAWaterfall
        Dim _GanttItemComparer As CSAddOn.MyGanttItemComparerAsWBS
        ' Each mode installs its own comparer on the Gantt's layout logic and sets the WBS flag
        ' used by the sorting code in step with it.
        If Me.BehavesAsAWBSInsteadOfAWaterfall Then
            _GanttItemComparer = New CSAddOn.MyGanttItemComparerAsWBS()
            Gantt1.LayoutLogic.ItemComparer = _GanttItemComparer
            PlannerIsShownAsAWBS = True
        Else
            Gantt1.LayoutLogic.ItemComparer = New CSAddOn.MyGanttItemComparer()
            PlannerIsShownAsAWBS = False
        End If
    End Sub
    Public Overrides Sub AutoArrangeRows()
        ' Static guard: a call arriving while an arrangement is still running returns at once
        ' instead of rebuilding the table mid-walk.
        Static AlreadyIn As Boolean = False
        If AlreadyIn Then Exit Sub
        AlreadyIn = True

        cmd = New SQLite.SQLiteCommand("", estimate.EstimateConnection)
        da = New SQLite.SQLiteDataAdapter(cmd)
        ' The temporary table lives on the estimate connection, so it is dropped first; each
        ' arrangement then starts from an empty table with the columns of the current mode.
        cmd.CommandText = "Drop Table IF Exists SortGantt"
        cmd.ExecuteNonQuery()
        If PlannerIsShownAsAWBS = False Then
            cmd.CommandText =
                "CREATE TEMP TABLE SortGantt (Key Nvarchar(100) , OldIndex Integer , StartDate Double , EndDate Double, ParentKey Nvarchar(100))"
        Else
            cmd.CommandText =
                "CREATE TEMP TABLE SortGantt (Key Nvarchar(100) , PositionOnScreen Double , ParentKey Nvarchar(100))"
        End If
        cmd.ExecuteNonQuery()
        If PlannerIsShownAsAWBS = False Then
            QDAPI.Common.AddParameter2Cmd(cmd, "@Key", DbType.String, 4, "")
            QDAPI.Common.AddParameter2Cmd(cmd, "@ParentKey", DbType.String, 4, 0)
            QDAPI.Common.AddParameter2Cmd(cmd, "@StartDate", DbType.Double, 4, 0)
            QDAPI.Common.AddParameter2Cmd(cmd, "@EndDate", DbType.Double, 4, 0)
            QDAPI.Common.AddParameter2Cmd(cmd, "@OldIndex", DbType.Int32, 4, 0)
        Else
            QDAPI.Common.AddParameter2Cmd(cmd, "@Key", DbType.String, 4, "")
            QDAPI.Common.AddParameter2Cmd(cmd, "@ParentKey", DbType.String, 4, 0)
            QDAPI.Common.AddParameter2Cmd(cmd, "@PositionOnScreen", DbType.Double, 4, 0)
        End If

        AllItems = New Dictionary(Of String, GanttItem)
        RowIndex = 0
        MyIndex = 0
        If PlannerIsShownAsAWBS = False Then
            cmd.CommandText =
                "Insert Into SortGantt (Key, ParentKey, StartDate, EndDate, OldIndex) Values (@Key, @ParentKey, @StartDate, @EndDate, @OldIndex)"
        Else
            cmd.CommandText =
                "Insert Into SortGantt (Key, ParentKey, PositionOnScreen) Values (@Key, @ParentKey, @PositionOnScreen)"
        End If
        For Each Group As GroupItem In Gantt1.Groups
            AllItems.Add(Group.Key, Group)
            cmd.Parameters("@Key").Value = If(Group.Key = Nothing, "", Group.Key)
            cmd.Parameters("@ParentKey").Value =
                If(Group.ParentItem Is Nothing, "", CType(Group.ParentItem, GanttItem).Key)
            If PlannerIsShownAsAWBS = False Then
                cmd.Parameters("@StartDate").Value = Group.StartDate.ToOADate
                cmd.Parameters("@EndDate").Value = Group.EndDate.ToOADate
                ' A numeric Tag is the MyIndex from the previous arrangement, otherwise the
                ' current RowIndex is used; dates decide first, so this only breaks ties. Example:
                ' two tasks with equal start and end dates and Tags 3 and 7 stay in order 3, 7.
                If IsNumeric(Group.Tag) Then
                    cmd.Parameters("@OldIndex").Value = CInt(Group.Tag)
                Else
                    cmd.Parameters("@OldIndex").Value = Group.RowIndex
                End If
            Else
                ' A missing or non-numeric PositionOnScreen is stored as 0, which places such
                ' items before any positive position among their siblings.
                Dim PositionOnScreen = Group.GetProperty("PositionOnScreen")
                If Not IsNothing(PositionOnScreen) Then
                    If IsNumeric(AdaptDotToSeparator(PositionOnScreen).Trim) Then
                        cmd.Parameters("@PositionOnScreen").Value = CDbl(AdaptDotToSeparator(PositionOnScreen).Trim)
                    Else
                        cmd.Parameters("@PositionOnScreen").Value = 0
                    End If
                Else
                    cmd.Parameters("@PositionOnScreen").Value = 0
                End If
            End If
            cmd.ExecuteNonQuery()
        Next
        For Each Task As TaskItem In Gantt1.Tasks
            AllItems.Add(Task.Key, Task)
            cmd.Parameters("@Key").Value = If(Task.Key = Nothing, "", Task.Key)
            cmd.Parameters("@ParentKey").Value =
                If(Task.ParentItem Is Nothing, "", Task.ParentItem.Key)
            If PlannerIsShownAsAWBS = False Then
                cmd.Parameters("@StartDate").Value = Task.StartDate.ToOADate
                cmd.Parameters("@EndDate").Value = Task.EndDate.ToOADate
                If IsNumeric(Task.Tag) Then
                    cmd.Parameters("@OldIndex").Value = CInt(Task.Tag)
                Else
                    cmd.Parameters("@OldIndex").Value = Task.RowIndex
                End If
            Else
                Dim PositionOnScreen1 = Task.GetProperty("PositionOnScreen")
                If Not IsNothing(PositionOnScreen1) Then
                    If IsNumeric(AdaptDotToSeparator(PositionOnScreen1).Trim) Then
                        cmd.Parameters("@PositionOnScreen").Value =
                            CDbl(AdaptDotToSeparator(PositionOnScreen1).Trim)
                    Else
                        cmd.Parameters("@PositionOnScreen").Value = 0
                    End If
                Else
                    cmd.Parameters("@PositionOnScreen").Value = 0
                End If
            End If
            cmd.ExecuteNonQuery()
        Next
        If PlannerIsShownAsAWBS = False Then
            ' Only roots are selected here and deeper levels are reached through AddItem, so an
            ' item whose parent key matches no stored key is never numbered.
            cmd.CommandText = "Select Key From SortGantt Where ParentKey = '' order by StartDate, EndDate, OldIndex"
        Else
            cmd.CommandText = "Select Key From SortGantt Where ParentKey = '' order by PositionOnScreen"
        End If
        Dim dt = New DataTable
        ' Results are loaded into a table before iterating, so the nested queries in AddItem can
        ' reuse cmd without disturbing this loop.
        da.Fill(dt)
        For Each Row As DataRow In dt.Rows
            AddItem(Row.Item("Key"))
        Next
        AlreadyIn = False
    End Sub
    ''' <summary>
    ''' Numbers one item, then for a group fetches its children in the mode's sort order and
    ''' recurses, so each group is directly followed by its whole subtree. Example: a visible group
    ''' G with visible tasks A and B gets rows 0, 1, 2.
    ''' </summary>
    Private Sub AddItem(Key As String)
        Dim item = AllItems(Key)
        If item.IsVisibleExpanded Then
            item.RowIndex = RowIndex
            RowIndex += 1
        Else
            ' Items not shown expanded all share row 0 and do not advance the visible row counter.
            item.RowIndex = 0

        End If
        item.Tag = MyIndex
        MyIndex += 1
        If item.ItemType = GanttItemType.GroupItem Then
            cmd.Parameters("@ParentKey").Value = item.Key
            If PlannerIsShownAsAWBS = False Then
                cmd.CommandText = "Select Key From SortGantt Where ParentKey = @ParentKey order by StartDate, EndDate, OldIndex"
            Else
                cmd.CommandText = "Select Key From SortGantt Where ParentKey = @ParentKey order by PositionOnScreen"
            End If

            Dim dt = New DataTable
            da.Fill(dt)
            For Each Row As DataRow In dt.Rows
                AddItem(Row.Item("Key"))
            Next
        End If
    End Sub
    Public Overrides Sub AutoMoveItems(Tasks As TaskItemCollection)
        MyBase.AutoMoveItems(Tasks)
    End Sub
End Class
End Namespace
