' Exposes the estimate's Gantt diagram to scripts. Tasks and groups are read into GanttItemInfo
' objects, and such objects are written back as new or updated diagram items, group memberships
' and WBS assignments. Reads go from the diagram item through the owner, task type, duration type,
' relation and hammock mappings. Writes go through WriteItemToGanttDiagram or
' UpdateItemInGanttDiagram, then SetRelationsInTask, the estimate's property adaptation and
' SetHammockDataInTask. The constructor must run first: it binds the diagram and grid only for
' version 0, fixes the read-only and hammock flags, and caches whether the diagram is
' WBS-oriented. Most edits hold the form's _CalledFromMacros flag only around the diagram calls,
' clear it in Finally blocks, then mark the diagram and estimate modified; checked failures
' surface as IxdazaApiException with a numeric Id, which the Obsolete overloads turn into return
' codes and ByRef messages.
Imports Ixdaza.Gantt
Imports Fennelor.Libs
Imports Fennelor.Libs.TFVersionSystem

<Obsolete("Use Qdv.UserApi.IGantt instead.")>
Partial Public Class QDVGantt
    Implements ILegacyQdvGantt
    Implements Ixdaza.UserApi.IGantt

    ''' <summary>
    ''' The estimate the class works on, taken from the caller's CurrentEstimate in the constructor.
    ''' Its form (_InterfaceFrmEstimate) is checked before reads and writes and carries the
    ''' _CalledFromMacros flag. Its UserPath prefixes every stored owner, and its MustBeSaved flag
    ''' is raised after edits.
    ''' </summary>
    Private _Estimate As QDAPI.Estimate
    ''' <summary>
    ''' The wrapper passed to the constructor; _Estimate is read from its CurrentEstimate at
    ''' construction time.
    ''' </summary>
    Private _CallingQDVEstimate As QDVEstimate
    ''' <summary>
    ''' Version number given to the constructor. Only 0 binds the live diagram and grid and makes
    ''' the class writable. Any other value leaves _GanttDiagram and _GanttDataGrid Nothing and
    ''' _ClassIsReadOnly True.
    ''' </summary>
    Private _Version As Integer = 0
    ''' <summary>
    ''' Starts True, so writes are refused unless the constructor reaches the version 0 branch.
    ''' AddChildToGroup, RemoveChildFromGroup, RemoveAllChildrenFromGroup, EmptyGantt,
    ''' RemoveGanttItem and WriteItemToGanttDiagram test it before any other check.
    ''' </summary>
    Private _ClassIsReadOnly As Boolean = True
    ''' <summary>
    ''' The diagram that item reads and writes go through. Its Tasks and Groups collections are
    ''' looked up both by item key and by position. Assigned only for version 0.
    ''' </summary>
    Private _GanttDiagram As KS.Gantt.Gantt = Nothing
    ''' <summary>
    ''' Grid shown with the diagram; it is refreshed, suspended and resumed together with the
    ''' diagram by RefreshGanttDiagram, GanttSuspendLayout and GanttResumeLayout.
    ''' </summary>
    Private _GanttDataGrid As GanttDataGrid = Nothing
    ''' <summary>
    ''' Cached result of SetGanttShownAsWBS. When True, each item's "PositionOnScreen" property is
    ''' read into RowOrderForWbsOrientedDiagram and written back from it. When False, that property
    ''' is neither read nor written.
    ''' </summary>
    Private _GanttShownAsWBS As Boolean = False
    ''' <summary>
    ''' Captured once when the instance is created. ReplaceDotBySeparator swaps it into stored
    ''' positions so that IsNumeric and CDbl, which parse with the current culture, accept them.
    ''' Under a culture whose separator is ",", the stored "2.5" becomes "2,5" before parsing.
    ''' </summary>
    Private DecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    ''' <summary>
    ''' Read from the estimate's editing options in the constructor. While False, hammock markers on
    ''' tasks are ignored when reading, and a DurationMode of IsHammock is rejected when writing.
    ''' </summary>
    Private _HammockTasksAllowed As Boolean = False
    ''' <summary>
    ''' Gate checked at the top of GetHammockDataFromTask, SetHammockDataInTask and
    ''' RecomputeDatesAndDependenciesForHammockTask, and in the IsHammock branch of both writers'
    ''' TaskType mappings.
    ''' </summary>
    Private ReadOnly Property HammockTasksAllowed As Boolean Implements Ixdaza.UserApi.IGantt.HammockTasksAllowed
        Get
            Return _HammockTasksAllowed
        End Get
    End Property

    ''' <summary>
    ''' Recomputes the cached display state from the diagram; at present that is only the WBS flag.
    ''' The constructor calls it last. It must be called again after the project's "Behavior"
    ''' property changes, otherwise _GanttShownAsWBS keeps its earlier value.
    ''' </summary>
    Private Sub UpdateClassData() Implements ILegacyQdvGantt.UpdateClassData
        SetGanttShownAsWBS()
    End Sub

    ''' <summary>
    ''' Returns a blank item: empty parent identifier, row 0, and dates from now to now plus one
    ''' day. Passed to WriteItemToGanttDiagram with no existing identifier, it creates an item whose
    ''' ParentItemKey is the empty string, because ParentIdentifier is copied there unchanged.
    ''' </summary>
    Private Function GetNewItem() As Ixdaza.UserApi.IGanttItemInfo Implements Ixdaza.UserApi.IGantt.GetNewItem
        Return New GanttItemInfo("", 0)
    End Function

    ''' <summary>
    ''' Lists the keys of a group's direct children in ChildItems order. Neither the read-only flag
    ''' nor the open form is checked, so the group lookup is the only validation.
    ''' </summary>
    Private Function GetChildIDsOfGroup(parentGroupIdentifier As String) As List(Of String) Implements Ixdaza.UserApi.IGantt.GetChildIDsOfGroup
        Dim parentGroup As GroupItem = Nothing
        ' Any exception from the keyed lookup is swallowed and leaves parentGroup Nothing. An
        ' unknown key and a failing lookup therefore both end in the same
        ' NoGanttGroupWithIdentifier error.
        Try
            parentGroup = _GanttDiagram.Groups.Item(parentGroupIdentifier)
        Catch
        End Try


        ' Check -            
        If IsNothing(parentGroup) Then
            ' The same number goes to PostError, which builds the message from the method name,
            ' number and identifier, and to the exception, where the legacy wrappers read it back
            ' as Id.
            Dim errorNum As Integer = ApiErrorCode.NoGanttGroupWithIdentifier
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrorHandling.PostError("GetChildIDsOfGroup", errorNum, parentGroupIdentifier), errorNum)
        End If

        ' add tasks :
        Dim result As New List(Of String)
        ' Only direct children are listed: a nested group contributes its own key but not the keys
        ' below it. A group without children gives an empty list, not Nothing.
        For Each child As GanttItem In parentGroup.ChildItems
            result.Add(child.Key)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Adds an existing task or phase as child of an existing Gantt group.
    ''' </summary>
    ''' <param name="parentGroupIdentifier" >The identifier of the parent group.</param>
    ''' <param name="childItemIdentifier">The identifier of the child item.</param>
    Private Sub AddChildToGroup(parentGroupIdentifier As String, childItemIdentifier As String) Implements Ixdaza.UserApi.IGantt.AddChildToGroup
        ' Shared by the three early checks. The first failing check throws, so the order is
        ' read-only, then open form, then group existence.
        Dim ErrNum As Integer = 0, ErrMsg As String = ""
        ' Is current estimate readonly (freeze) ? 
        If _ClassIsReadOnly Then
            ' A read-only instance stops here, before the form is dereferenced below.
            ErrNum = 20005
            ErrMsg = ErrorHandling.PostError("AddChildToGroup", ErrNum, parentGroupIdentifier)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        ' Estimate is open?
        If IsNothing(_Estimate._InterfaceFrmEstimate) Then
            ' The form is needed because the edit path below sets its _CalledFromMacros flag
            ' around AddChild.
            ErrNum = 20004
            ErrMsg = ErrorHandling.PostError("AddChildToGroup", ErrNum, parentGroupIdentifier)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If


        ' look if group exists :
        Dim ParentGroup As GroupItem = Nothing
        ' As in GetChildIDsOfGroup, a failing group lookup is treated as "not found".
        Try
            ParentGroup = _GanttDiagram.Groups.Item(parentGroupIdentifier)
        Catch
        End Try
        If IsNothing(ParentGroup) Then
            ErrMsg = "Identifier: " & parentGroupIdentifier & " doesn't match any existing group!"
            ErrNum = 20009
            ErrorHandling.SetGlobalErrorMessageIfEmpty("AddChildToGroup", ErrMsg)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        ' second check Does it already include task 
        Dim PresenceFlag As Boolean = False
        ' Only direct children are compared. If the child is already there, the method returns
        ' without error and without marking the diagram or estimate modified, so repeating a call
        ' with the same pair has no further effect.
        For Each child As GanttItem In ParentGroup.ChildItems
            If child.Key = childItemIdentifier Then
                PresenceFlag = True
                Exit For
            End If
        Next

        ' Add task if necessary :
        If PresenceFlag = False Then
            Try
                Dim NewGanttItem As GanttItem = Nothing, matchingGroup As GroupItem = Nothing,
                    matchingTask As TaskItem = Nothing
                ' The key is tried in Tasks first and in Groups only when no task matched, so a
                ' key present in both collections is added as the task. Lookup exceptions are
                ' swallowed in both cases and simply leave the variable Nothing.
                Try
                    matchingTask = _GanttDiagram.Tasks.Item(childItemIdentifier)
                Catch
                End Try


                If Not IsNothing(matchingTask) Then
                    NewGanttItem = matchingTask
                Else
                    Try
                        matchingGroup = _GanttDiagram.Groups.Item(childItemIdentifier)
                    Catch
                    End Try
                    If Not IsNothing(matchingGroup) Then NewGanttItem = matchingGroup
                End If

                ' A key found in neither collection leads to the "cannot be found" branch below
                ' instead of calling AddChild with Nothing.
                If Not IsNothing(NewGanttItem) Then
                    ' --- the next line needed to avoid dependent item to prompt its parent when the item is moved in Gantt 
                    _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
                    ' The Finally clears the flag even when AddChild throws, so the form does not
                    ' keep it set after a failed call.
                    Try
                        ParentGroup.AddChild(NewGanttItem)
                    Finally
                        _Estimate._InterfaceFrmEstimate._CalledFromMacros = False
                    End Try
                Else
                    ' Reached only when both lookups above came back empty for
                    ' childItemIdentifier.
                    ErrMsg = "Item whose identifier is: " & childItemIdentifier & " cannot be found!"
                    ErrNum = 20013
                    ErrorHandling.SetGlobalErrorMessageIfEmpty("AddChildToGroup", ErrMsg)
                    Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
                End If
            Catch ue As System.Exception
                ' The original exception is kept as the inner exception, and its message is
                ' appended after a blank line so callers see both the API message and the cause.
                ErrMsg = "Cannot add item whose identifier is: " & childItemIdentifier & "!" & vbCrLf _
                         & vbCrLf & ue.Message
                ErrNum = 20014
                ErrorHandling.SetGlobalErrorMessageIfEmpty("AddChildToGroup", ErrMsg)
                Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum, ue)
            End Try
            ' Reached only after the add succeeded; a failure above leaves both the diagram's
            ' modified state and MustBeSaved as they were.
            _GanttDiagram.SetModified()
            _Estimate.MustBeSaved = True
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AddChildToGroup: read-only check, open-form check, group lookup, then a direct-child
    ''' scan. When the child key is not among the group's direct children, nothing happens and no
    ''' error is raised. RemoveChild is given the key string rather than the item object.
    ''' </summary>
    Private Sub RemoveChildFromGroup(parentGroupIdentifier As String, childItemIdentifier As String) _
        Implements Ixdaza.UserApi.IGantt.RemoveChildFromGroup

        ' Is current estimate readonly (freeze) ? 
        If _ClassIsReadOnly Then
            ' This method and the ones below use named ApiErrorCode values for the same checks
            ' that AddChildToGroup reports with literal numbers.
            Dim errorMsg As String = "Cannot write to Gantt in this context!"
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveChildFromGroup", errorMsg)
            Dim ErrNum As Integer = ApiErrorCode.GanttIsReadOnly
            Throw New Ixdaza.UserApi.IxdazaApiException(errorMsg, ErrNum)
        End If

        ' check if estimate is opened
        If IsNothing(_Estimate._InterfaceFrmEstimate) Then
            Dim errorMsg As String = "Must be called from an open estimate!"
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveChildFromGroup", errorMsg)
            Dim errorNum As Integer = ApiErrorCode.MustBeCalledFromOpenedEstimate
            Throw New Ixdaza.UserApi.IxdazaApiException(errorMsg, errorNum)
        End If

        ' look if group exists :
        Dim ParentGroup As GroupItem = Nothing
        Try
            ParentGroup = _GanttDiagram.Groups.Item(parentGroupIdentifier)
        Catch
        End Try
        If IsNothing(ParentGroup) Then
            Dim ErrMsg As String = "Identifier: " & parentGroupIdentifier & " doesn't match any existing group!"
            Dim ErrNum As Integer = ApiErrorCode.NoGanttGroupWithIdentifier
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveChildFromGroup", ErrMsg)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        ' look if Child item exists :
        Dim PresenceFlag As Boolean = False
        ' Same direct-child scan as AddChildToGroup; the flag decides whether a removal is
        ' attempted at all.
        For Each child As GanttItem In ParentGroup.ChildItems
            If child.Key = childItemIdentifier Then
                PresenceFlag = True
                Exit For
            End If
        Next

        ' Remove child item if necessary :
        If PresenceFlag = True Then
            ' --- the next lines are needed to avoid dependent item to prompt its parent when the item is moved in Gantt 
            _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
            ' The flag set just before this Try is cleared in its Finally, so it is reset whether
            ' RemoveChild succeeds or throws.
            Try
                ParentGroup.RemoveChild(childItemIdentifier)
            Catch ue As Exception
                Dim ErrMsg As String = "Cannot remove item whose identifier is: " & childItemIdentifier & "!" & vbCrLf _
                                       & vbCrLf & ue.Message
                Dim ErrNum As Integer = ApiErrorCode.CannotDeleteGanttItem
                ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveChildFromGroup", ErrMsg)
                Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum, ue)
            Finally
                _Estimate._InterfaceFrmEstimate._CalledFromMacros = False
            End Try
            ' Only reached after a successful removal, so a no-op call leaves the estimate
            ' unmarked.
            _GanttDiagram.SetModified()
            _Estimate.MustBeSaved = True
        End If
    End Sub

    ''' <summary>
    ''' Removes all children from within an existing Gantt group.
    ''' </summary>
    ''' <param name="parentGroupIdentifier" >The identifier of the parent group.</param>
    Private Sub RemoveAllChildrenFromGroup(parentGroupIdentifier As String) _
        Implements Ixdaza.UserApi.IGantt.RemoveAllChildrenFromGroup
        ' Error messages in this method are registered under "ClearAllChildFromGroup", the name of
        ' its legacy wrapper. Its numeric codes are the same literals AddChildToGroup uses for the
        ' same three checks.
        Dim ErrNum As Integer = 0,
            ErrMsg As String = ""

        ' Is current estimate readonly (freeze) ? 
        If _ClassIsReadOnly Then
            ErrMsg = "Cannot write to Gantt in this context!"
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ClearAllChildFromGroup", ErrMsg)
            ErrNum = 20005
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        ' check if estimate is opened
        If IsNothing(_Estimate._InterfaceFrmEstimate) Then
            ErrMsg = "Must be called from an open estimate!"
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ClearAllChildFromGroup", ErrMsg)
            ErrNum = 20004
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        ' look if group exists :
        Dim ParentGroup As GroupItem = Nothing
        ' A failing group lookup counts as "not found", as in the other group methods.
        Try
            ParentGroup = _GanttDiagram.Groups.Item(parentGroupIdentifier)
        Catch
        End Try
        If IsNothing(ParentGroup) Then
            ErrMsg = "Identifier: " & parentGroupIdentifier & " doesn't match any existing group!"
            ErrNum = 20009
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ClearAllChildFromGroup", ErrMsg)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        ' Remove child item if necessary :
        ' --- the next lines are needed to avoid dependent item to prompt its parent when the item is moved in Gantt 
        _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
        ' There is no Catch here. A failure in ClearChildItems propagates as the original
        ' exception, unwrapped, after the Finally resets the flag; the legacy wrapper then reports
        ' it as -1.
        Try
            ParentGroup.ClearChildItems()
        Finally
            _Estimate._InterfaceFrmEstimate._CalledFromMacros = False
        End Try
        ' Runs whenever ClearChildItems returns, including for a group that had no children, so
        ' even an empty clear marks the estimate for saving.
        _GanttDiagram.SetModified()
        _Estimate.MustBeSaved = True
    End Sub

    ''' <summary>
    ''' Builds an item-info list of every task followed by every group, in collection index order
    ''' rather than display order. RowPosition carries each item's RowIndex for callers that need
    ''' display order. Only the open form is checked, not the read-only flag. Any failure in either
    ''' loop discards the partial list and raises a single wrapped error.
    ''' </summary>
    Private Function GetAllGanttItems() As List(Of Ixdaza.UserApi.IGanttItemInfo) _
        Implements Ixdaza.UserApi.IGantt.GetAllGanttItems
        Dim ErrMsg As String
        Dim ErrNum As Integer

        ' Estimate is open?
        If IsNothing(_Estimate._InterfaceFrmEstimate) Then
            ErrMsg = "GetAllGanttTasks must be called from an open estimate!"
            ErrNum = 20004
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetAllGanttItems", ErrMsg)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        ' Tasks are added first and groups second, so a group's index in the result is never below
        ' the task count.
        Dim TasksCollection As New List(Of Ixdaza.UserApi.IGanttItemInfo)

        Try
            ' get tasks : 
            For n As Integer = 0 To _GanttDiagram.Tasks.Count - 1
                ' Positional access; the index runs from 0 to Count - 1, so an empty Tasks
                ' collection skips the loop entirely.
                Dim CurrentTaskInGantt As TaskItem = _GanttDiagram.Tasks.Item(n)

                ' create a task TaskForGanttProperty object :
                Dim NewTaskForGanttProperty As Ixdaza.UserApi.IGanttItemInfo = New GanttItemInfo(CurrentTaskInGantt.ParentItemKey, CurrentTaskInGantt.RowIndex)
                ' UniqueIdentifier must be set before GetHammockDataFromTask runs below, because
                ' AddHammockChildTask compares each child key with it.
                NewTaskForGanttProperty.UniqueIdentifier = CurrentTaskInGantt.Key
                NewTaskForGanttProperty.DescriptionText = CurrentTaskInGantt.Text
                NewTaskForGanttProperty.StartDate = CurrentTaskInGantt.StartDate
                NewTaskForGanttProperty.EndDate = CurrentTaskInGantt.EndDate
                NewTaskForGanttProperty.DurationInDays = CurrentTaskInGantt.DurationDays
                NewTaskForGanttProperty.ASAP = CurrentTaskInGantt.ASAP
                ' Stored owners are the estimate's UserPath followed by the caller's owner (see
                ' the writers); this strips the prefix again. With UserPath "root\" and stored
                ' "root\team\", Mid from position 6 gives "team\". A stored owner outside
                ' UserPath, or none at all, becomes "". With an empty UserPath, StartsWith("") is
                ' True and the stored value is returned whole. The Owner setter then trims it and
                ' appends "\" when missing.
                Dim CurrentOwner As String = CStr(CurrentTaskInGantt.GetProperty("Owner"))
                If Not CurrentOwner Is Nothing Then
                    If CurrentOwner.StartsWith(_Estimate.UserPath) Then
                        If _Estimate.UserPath <> "" Then
                            NewTaskForGanttProperty.Owner = Mid(CurrentOwner, Len(_Estimate.UserPath) + 1)
                        Else
                            NewTaskForGanttProperty.Owner = CurrentOwner
                        End If
                    Else
                        NewTaskForGanttProperty.Owner = ""
                    End If
                Else
                    NewTaskForGanttProperty.Owner = ""
                End If
                NewTaskForGanttProperty.IsMilestone = CurrentTaskInGantt.IsMilestone

                ' Manual and any type not listed map to IsStatic. The writers map IsStatic back to
                ' Manual through their Case Else, so such tasks come back as Manual after a
                ' read-write round trip.
                Select Case CurrentTaskInGantt.TaskType
                    Case TaskItem.TaskTypes.Manual
                        NewTaskForGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsStatic
                    Case TaskItem.TaskTypes.Fixed_Duration
                        NewTaskForGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration
                    Case TaskItem.TaskTypes.Fixed_Units
                        NewTaskForGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedUnits
                    Case TaskItem.TaskTypes.Fixed_Work
                        NewTaskForGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedWork
                    Case Else
                        NewTaskForGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsStatic
                End Select

                ' Hours maps to IsWorkingHours; every other duration type is reported as full
                ' working days.
                Select Case CurrentTaskInGantt.DurationType
                    Case TaskItem.DurationTypes.Hours
                        NewTaskForGanttProperty.DurationType = Ixdaza.UserApi.GanttTaskDurationType.IsWorkingHours
                    Case Else
                        NewTaskForGanttProperty.DurationType = Ixdaza.UserApi.GanttTaskDurationType.IsFullWorkingDays
                End Select

                ' get relations : 
                NewTaskForGanttProperty.TaskRelations = GetRelationsFromTask(CurrentTaskInGantt)
                ' Must follow the TaskType mapping above. For a task marked "x", it overwrites
                ' DurationMode with IsHammock, and that is what allows the child list to be
                ' refilled.
                GetHammockDataFromTask(CurrentTaskInGantt, NewTaskForGanttProperty)

                ' translate position on screen in a position (if kind of WBS Orientation)
                If _GanttShownAsWBS Then
                    ' Positions are stored with a leading space and a dot decimal by the writers,
                    ' for example " 2.5". Trim removes the space, and ReplaceDotBySeparator adapts
                    ' the decimal before IsNumeric. A missing or non-numeric value leaves
                    ' RowOrderForWbsOrientedDiagram at 0.
                    Dim PositionOnScreen As String =
                            ReplaceDotBySeparator(NeverNull(CurrentTaskInGantt.GetProperty("PositionOnScreen")).Trim)
                    If IsNumeric(PositionOnScreen) Then
                        NewTaskForGanttProperty.RowOrderForWbsOrientedDiagram = CDbl(PositionOnScreen)
                    End If
                End If

                ' Set explicitly so the shared item-info type tells tasks and groups apart for
                ' callers that mix both in one list.
                NewTaskForGanttProperty.IsGroup = False

                ' add task to the tasks list : 
                TasksCollection.Add(NewTaskForGanttProperty)
            Next n

            ' get groups : 
            For n As Integer = 0 To _GanttDiagram.Groups.Count - 1
                ' Groups get fixed values for the task-only fields: ASAP False, not a milestone,
                ' IsStatic, full working days and no relations. Hammock data is never read for
                ' groups.
                Dim CurrentGroupInGantt As GroupItem = _GanttDiagram.Groups.Item(n)

                ' create a task TaskForGanttProperty object :
                Dim NewTaskForGanttProperty As Ixdaza.UserApi.IGanttItemInfo = New GanttItemInfo(CurrentGroupInGantt.ParentItemKey, CurrentGroupInGantt.RowIndex)
                NewTaskForGanttProperty.UniqueIdentifier = CurrentGroupInGantt.Key
                NewTaskForGanttProperty.DescriptionText = CurrentGroupInGantt.Text
                NewTaskForGanttProperty.StartDate = CurrentGroupInGantt.StartDate
                NewTaskForGanttProperty.EndDate = CurrentGroupInGantt.EndDate
                NewTaskForGanttProperty.DurationInDays = CurrentGroupInGantt.DurationDays
                NewTaskForGanttProperty.IsGroup = True
                NewTaskForGanttProperty.ASAP = False
                Dim CurrentOwner As String = CStr(CurrentGroupInGantt.GetProperty("Owner"))
                If Not CurrentOwner Is Nothing Then
                    If CurrentOwner.StartsWith(_Estimate.UserPath) Then
                        If _Estimate.UserPath <> "" Then
                            NewTaskForGanttProperty.Owner = Mid(CurrentOwner, Len(_Estimate.UserPath) + 1)
                        Else
                            NewTaskForGanttProperty.Owner = CurrentOwner
                        End If
                    Else
                        NewTaskForGanttProperty.Owner = ""
                    End If
                Else
                    NewTaskForGanttProperty.Owner = ""
                End If

                NewTaskForGanttProperty.IsMilestone = False
                NewTaskForGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsStatic
                NewTaskForGanttProperty.DurationType = Ixdaza.UserApi.GanttTaskDurationType.IsFullWorkingDays
                ' Nothing, not an empty list; the interface setter passes Nothing through
                ' unchanged, so callers must test for it.
                NewTaskForGanttProperty.TaskRelations = Nothing

                ' translate position on screen in a position (if kind of WBS Orientation)
                If _GanttShownAsWBS Then
                    Dim PositionOnScreen As String =
                            ReplaceDotBySeparator(NeverNull(CurrentGroupInGantt.GetProperty("PositionOnScreen")).Trim)
                    If IsNumeric(PositionOnScreen) Then
                        NewTaskForGanttProperty.RowOrderForWbsOrientedDiagram = CDbl(PositionOnScreen)
                    End If
                End If

                ' add group to the tasks list : 
                TasksCollection.Add(NewTaskForGanttProperty)
            Next n
        Catch uex As Exception
            ' Any exception from either loop, including one raised while filling a hammock child
            ' list, ends up here wrapped with the original as inner exception.
            ErrMsg = "Cannot get Gantt items list!" & vbCrLf & vbCrLf _
                & uex.Message
            ErrNum = 20023
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetAllGanttItems", ErrMsg)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum, uex)
        End Try

        Return TasksCollection
    End Function

    ''' <summary>
    ''' Returns Nothing both when the task has no Dependencies collection and when it is empty,
    ''' never an empty list, so callers and scripts must test for Nothing. Each dependency becomes
    ''' one relation carrying the other task's key, its mode, its type and DelayDays.
    ''' </summary>
    Private Function GetRelationsFromTask(Task As TaskItem) As List(Of Ixdaza.UserApi.IGanttTaskRelation)
        ' Get Relations from Gantt Diagram :
        ' get relations : 
        If IsNothing(Task.Dependencies) = False Then
            Dim CollecOfTaskRelations As TaskRelationCollection = Task.Dependencies
            Dim CurrentTaskRelationsForGanttProperty As New List(Of Ixdaza.UserApi.IGanttTaskRelation)

            If CollecOfTaskRelations.Count > 0 Then
                For Each CurrentRelation As KS.Gantt.TaskRelation In CollecOfTaskRelations
                    Dim NewTaskRelationsForGanttProperty As New QDVGantt.TaskRelation()
                    NewTaskRelationsForGanttProperty.RelatedTaskID = CurrentRelation.TaskKey
                    ' Mode 0 reads as Soft and every other value as Hard. SetRelationsInTask
                    ' writes Soft as 0 and anything else as 1, so a stored mode of 2 reads as Hard
                    ' and is written back as 1.
                    If CurrentRelation.TaskRelationMode = 0 Then
                        NewTaskRelationsForGanttProperty.RelationMode = RelationMode.Soft
                    Else
                        NewTaskRelationsForGanttProperty.RelationMode = RelationMode.Hard
                    End If

                    ' FinishToStart and any type not listed map to EndStart. The writer maps
                    ' EndStart back to FinishToStart, so the four named types survive a round trip
                    ' unchanged.
                    Select Case CurrentRelation.TaskRelationType
                        Case TaskRelationTypes.FinishToFinish
                            NewTaskRelationsForGanttProperty.RelationType = RelationType.EndEnd
                        Case TaskRelationTypes.StartToFinish
                            NewTaskRelationsForGanttProperty.RelationType = RelationType.StartEnd
                        Case TaskRelationTypes.StartToStart
                            NewTaskRelationsForGanttProperty.RelationType = RelationType.StartStart
                        Case Else
                            NewTaskRelationsForGanttProperty.RelationType = RelationType.EndStart
                    End Select

                    NewTaskRelationsForGanttProperty.DelayDays = CurrentRelation.DelayDays
                    CurrentTaskRelationsForGanttProperty.Add(NewTaskRelationsForGanttProperty)
                Next CurrentRelation
                Return CurrentTaskRelationsForGanttProperty
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Fills hammock data only when hammock tasks are allowed and the task's "IsHammock" property
    ''' text is exactly "x". The null-conditional ToString makes a missing property compare as
    ''' Nothing and fail the test. Otherwise destItem keeps whatever DurationMode the caller set.
    ''' </summary>
    Private Sub GetHammockDataFromTask(srcKsGanttTask As TaskItem, destItem As Ixdaza.UserApi.IGanttItemInfo)

        If HammockTasksAllowed Then
            Dim isHammockStringValue As Object = srcKsGanttTask.GetProperty("IsHammock")
            If isHammockStringValue?.ToString() = "x" Then
                ' Must come before AddHammockChildTask, which throws InvalidOperationException
                ' unless DurationMode is already IsHammock.
                destItem.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsHammock
                ' Clears first, so reading the same task twice into one item does not merge old
                ' and new children.
                destItem.RemoveAllHammockChildTasks()

                ' TryCast gives Nothing when the property is missing or not a String; the hammock
                ' then has no children.
                Dim hammockChildsStringValue As String = TryCast(srcKsGanttTask.GetProperty("TasksWhichHammockIsBoundTo"), String)
                If Not hammockChildsStringValue Is Nothing Then
                    ' The stored list has "|" after each key (see SetHammockDataInTask).
                    ' RemoveEmptyEntries drops the empty trailing piece, so "T1|T2|" yields T1 and
                    ' T2. Duplicates are ignored by AddHammockChildTask, and a key equal to the
                    ' item's own identifier makes it throw ArgumentException, which the calling
                    ' reader wraps.
                    For Each hammockChildID As String In hammockChildsStringValue.Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
                        destItem.AddHammockChildTask(hammockChildID)
                    Next
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Reconciles the task's Dependencies with srcItem.TaskRelations, matched by related task key.
    ''' Matching relations are updated, missing ones added, and relations whose key is not requested
    ''' are removed. When TaskRelations is Nothing the dependencies are left untouched, while an
    ''' empty list removes them all. Example: requesting T2 as StartStart, Soft, 1.5 days over
    ''' existing T2 (FinishToStart, mode 1) and T3 gives T2 as StartToStart, mode 0, 1.5 days, and
    ''' removes T3.
    ''' </summary>
    Private Sub SetRelationsInTask(srcItem As Ixdaza.UserApi.IGanttItemInfo, destKSGanttTask As TaskItem)
        If Not IsNothing(srcItem.TaskRelations) Then
            Dim CollecOfTaskRelations As TaskRelationCollection = destKSGanttTask.Dependencies

            ' create / edit relation 
            For Each CurrentRelation As Object In srcItem.TaskRelations
                ' DirectCast requires every requested relation to be this class's TaskRelation.
                ' Any other IGanttTaskRelation implementation throws InvalidCastException, which
                ' the writers wrap.
                Dim CurrentTaskRelationsForGanttProperty As QDVGantt.TaskRelation = DirectCast(CurrentRelation, QDVGantt.TaskRelation)
                Dim RelatedTaskID As String = CurrentTaskRelationsForGanttProperty.RelatedTaskID

                ' Relations with an empty key are skipped here. Since they match no existing key,
                ' they also keep nothing alive in the removal pass below.
                If Not RelatedTaskID = "" Then
                    Dim CreateNewFlag As Boolean = False

                    If Not IsNothing(CollecOfTaskRelations) Then
                        Dim RelationWithExistingCanBeDone As Boolean = False
                        Dim RelationWithExisting As KS.Gantt.TaskRelation = Nothing

                        ' Only the first existing relation with the key is updated. If the request
                        ' lists the same key twice, the second entry overwrites the first one's
                        ' values on that same relation.
                        For Each CurrentKSTaskRelation As KS.Gantt.TaskRelation In CollecOfTaskRelations
                            If CurrentKSTaskRelation.TaskKey = RelatedTaskID Then
                                RelationWithExisting = CurrentKSTaskRelation
                                RelationWithExistingCanBeDone = True
                                Exit For
                            End If
                        Next CurrentKSTaskRelation

                        If RelationWithExistingCanBeDone Then
                            ' The inverse of the read mapping: Soft becomes mode 0, and Hard or
                            ' any other value becomes mode 1.
                            Select Case CurrentTaskRelationsForGanttProperty.RelationMode
                                Case QDVGantt.RelationMode.Soft
                                    RelationWithExisting.TaskRelationMode = 0
                                Case Else
                                    RelationWithExisting.TaskRelationMode = 1
                            End Select

                            ' EndStart and any value not listed become FinishToStart, matching the
                            ' read mapping's default.
                            Select Case CurrentTaskRelationsForGanttProperty.RelationType
                                Case QDVGantt.RelationType.EndEnd
                                    RelationWithExisting.TaskRelationType = TaskRelationTypes.FinishToFinish
                                Case QDVGantt.RelationType.StartEnd
                                    RelationWithExisting.TaskRelationType = TaskRelationTypes.StartToFinish
                                Case QDVGantt.RelationType.StartStart
                                    RelationWithExisting.TaskRelationType = TaskRelationTypes.StartToStart
                                Case Else
                                    RelationWithExisting.TaskRelationType = TaskRelationTypes.FinishToStart
                            End Select

                            RelationWithExisting.DelayDays = CurrentTaskRelationsForGanttProperty.DelayDays
                        Else
                            CreateNewFlag = True
                        End If
                    Else
                        CreateNewFlag = True
                    End If

                    ' A new relation is built with the same mode and type mappings as the update
                    ' branch above.
                    If CreateNewFlag Then
                        Dim NewRelation As New KS.Gantt.TaskRelation
                        NewRelation.TaskKey = RelatedTaskID

                        Select Case CurrentTaskRelationsForGanttProperty.RelationMode
                            Case QDVGantt.RelationMode.Soft
                                NewRelation.TaskRelationMode = 0
                            Case Else
                                NewRelation.TaskRelationMode = 1
                        End Select

                        Select Case CurrentTaskRelationsForGanttProperty.RelationType
                            Case QDVGantt.RelationType.EndEnd
                                NewRelation.TaskRelationType = TaskRelationTypes.FinishToFinish
                            Case QDVGantt.RelationType.StartEnd
                                NewRelation.TaskRelationType = TaskRelationTypes.StartToFinish
                            Case QDVGantt.RelationType.StartStart
                                NewRelation.TaskRelationType = TaskRelationTypes.StartToStart
                            Case Else
                                NewRelation.TaskRelationType = TaskRelationTypes.FinishToStart
                        End Select

                        NewRelation.DelayDays = CurrentTaskRelationsForGanttProperty.DelayDays
                        ' Added to the same collection the removal pass below enumerates; it
                        ' survives that pass because its key is among the requested ones.
                        CollecOfTaskRelations.Add(NewRelation)
                    End If
                End If
            Next CurrentRelation

            ' Must remove any relation ?? 
            Dim TasksKeysToRemove As New List(Of String)
            ' Keys to drop are collected first and removed after this enumeration ends, so the
            ' collection is not modified while it is being enumerated. Each existing relation is
            ' kept only if some requested relation names its key.
            For Each CurrentRelation As KS.Gantt.TaskRelation In CollecOfTaskRelations
                Dim RelationIsStillNeeded As Boolean = False

                ' look if relation has to be kept:
                For Each RelationAsked As QDVGantt.TaskRelation In srcItem.TaskRelations
                    If RelationAsked.RelatedTaskID = CurrentRelation.TaskKey Then
                        RelationIsStillNeeded = True
                        Exit For
                    End If
                Next RelationAsked

                ' add the relation with current task id to task's keys dictionnary if it must be removed
                If RelationIsStillNeeded = False Then TasksKeysToRemove.Add(CurrentRelation.TaskKey)
            Next CurrentRelation

            ' Remove pending relations : 
            For Each CurrentTaskKey As String In TasksKeysToRemove
                ' Each key is looked up again through Item(key), and that relation object is
                ' removed.
                CollecOfTaskRelations.Remove(CollecOfTaskRelations.Item(CurrentTaskKey))
            Next CurrentTaskKey
        End If
    End Sub

    ''' <summary>
    ''' Writes the hammock marker and child list into the task's properties when hammock tasks are
    ''' allowed. For a hammock it widens the earliest and latest date limits, clears both date
    ''' rules, stores "x" and the child keys, then recomputes its dates from the children. For any
    ''' other mode it blanks both properties, so turning a hammock back into an ordinary task
    ''' removes its marker. When hammocks are not allowed, nothing is written and stored markers
    ''' stay as they were.
    ''' </summary>
    Private Sub SetHammockDataInTask(srcItem As Ixdaza.UserApi.IGanttItemInfo, destKSGanttTask As TaskItem)

        If HammockTasksAllowed Then

            If srcItem.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsHammock Then
                'reset dates
                destKSGanttTask.EarliestStartDate = Date.MinValue
                ' MinValue for the earliest bounds and MaxValue for the latest bounds leave the
                ' widest possible window, so only the children's span decides the hammock's dates
                ' below.
                destKSGanttTask.EarliestEndDate = Date.MinValue
                destKSGanttTask.LatestEndDate = Date.MaxValue
                destKSGanttTask.LatestStartDate = Date.MaxValue

                ' Clearing both rules goes together with the widened bounds above, so no date rule
                ' competes with the span computed below.
                destKSGanttTask.StartDateRule = TaskItem.DateRules.None
                destKSGanttTask.EndDateRule = TaskItem.DateRules.None

                destKSGanttTask.SetProperty("IsHammock", "x")

                ' Each key is followed by "|", so {T1, T2} is stored as "T1|T2|" and an empty
                ' child list as "". GetHammockDataFromTask splits this format back.
                Dim tasksWhichHammockIsBoundTo As String = ""
                For Each hammockChildID As String In srcItem.HammockChildTasks
                    tasksWhichHammockIsBoundTo &= hammockChildID & "|"
                Next

                destKSGanttTask.SetProperty("TasksWhichHammockIsBoundTo", tasksWhichHammockIsBoundTo)

                ' Called after both properties are set and before the date recomputation below.
                QDAPI.Common.SetTaksAsHammock(destKSGanttTask)

                'recompute data for hammock
                RecomputeDatesAndDependenciesForHammockTask(srcItem, destKSGanttTask)

            Else

                destKSGanttTask.SetProperty("IsHammock", "")
                destKSGanttTask.SetProperty("TasksWhichHammockIsBoundTo", "")

            End If

        End If

    End Sub

    ''' <summary>
    ''' Sets the hammock's dates to the span of its children: the earliest start and latest end over
    ''' the listed tasks and, through groups, every task nested under them, skipping the hammock
    ''' itself. Each child task also loses a dependency that points back at the hammock. With
    ''' children running from day 3 to day 5 and from day 4 to day 10, the hammock becomes day 3 to
    ''' day 10. Keys found in neither Tasks nor Groups are ignored.
    ''' </summary>
    Private Sub RecomputeDatesAndDependenciesForHammockTask(srcHammockItem As Ixdaza.UserApi.IGanttItemInfo, destHammockKsGanttTask As TaskItem)
        If HammockTasksAllowed Then

            If srcHammockItem.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsHammock Then

                ' The bounds start at the opposite ends of the tracked range, so any child date
                ' inside it replaces them. If no child replaces them, the check below leaves the
                ' hammock's dates alone.
                Dim minStartDate As New Date(2099, 1, 1)
                Dim maxEndDate As New Date(1900, 1, 1)

                For Each hammockChildID As String In srcHammockItem.HammockChildTasks

                    ' Tasks are searched before Groups, as in the other lookups, so a key present
                    ' in both is treated as a task.
                    If _GanttDiagram.Tasks.ContainsKey(hammockChildID) Then
                        ' if it's a task

                        Dim currentChildTask As TaskItem = _GanttDiagram.Tasks(hammockChildID)

                        'set min/max start/end dates
                        If currentChildTask IsNot destHammockKsGanttTask Then
                            ' The reference check keeps the hammock task itself out of the span,
                            ' even if its own key is in the child list.
                            If currentChildTask.StartDate < minStartDate Then minStartDate = currentChildTask.StartDate
                            If currentChildTask.EndDate > maxEndDate Then maxEndDate = currentChildTask.EndDate
                        End If

                        'clear any link to hammock
                        If currentChildTask.Dependencies.Count > 0 Then
                            ' Stops after removing the first matching dependency, so the index
                            ' loop never reads past the shortened collection. One link per child
                            ' is removed on each call.
                            For i As Integer = 0 To currentChildTask.Dependencies.Count - 1
                                If currentChildTask.Dependencies(i).TaskKey = destHammockKsGanttTask.Key Then
                                    currentChildTask.Dependencies.Remove(currentChildTask.Dependencies(i))
                                    Exit For
                                End If
                            Next
                        End If

                    ElseIf _GanttDiagram.Groups.ContainsKey(hammockChildID) Then
                        ' if it's a group

                        Dim currentChildGroup As GroupItem = _GanttDiagram.Groups(hammockChildID)

                        ' Start and end bounds are passed ByRef and widened in place by the
                        ' recursion.
                        RecomputeDatesAndDependenciesForGroupUnderHammockTask(currentChildGroup, minStartDate, maxEndDate, destHammockKsGanttTask)

                    End If

                Next

                ' All three conditions must hold: both bounds moved from their starting values,
                ' and the end is not before the start. When no listed child is found, the dates
                ' stay unchanged.
                If minStartDate < New Date(2099, 1, 1) AndAlso
                   maxEndDate > New Date(1900, 1, 1) AndAlso
                   maxEndDate >= minStartDate Then

                    ' Both dates are assigned together, and only when at least one differs from
                    ' the computed span.
                    If destHammockKsGanttTask.StartDate <> minStartDate OrElse destHammockKsGanttTask.EndDate <> maxEndDate Then
                        destHammockKsGanttTask.StartDate = minStartDate
                        destHammockKsGanttTask.EndDate = maxEndDate
                        'update the item with new dates (and not to get it reapplied back)
                        srcHammockItem.StartDate = minStartDate
                        srcHammockItem.EndDate = maxEndDate
                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Walks a group's subtree for RecomputeDatesAndDependenciesForHammockTask. Every task other
    ''' than the calling hammock widens startDate and endDate, which are ByRef so the widening
    ''' reaches the caller, and loses one dependency on the hammock. Nested groups recurse, and
    ''' items of any other ItemType are skipped.
    ''' </summary>
    Private Sub RecomputeDatesAndDependenciesForGroupUnderHammockTask(group As GroupItem, ByRef startDate As Date, ByRef endDate As Date, callingHammockItem As TaskItem)
        For Each childItem As GanttItem In group.ChildItems

            If childItem.ItemType = GanttItemType.Task Then
                ' child is a task

                If childItem IsNot callingHammockItem Then

                    If childItem.StartDate < startDate Then startDate = childItem.StartDate
                    If childItem.EndDate > endDate Then endDate = childItem.EndDate

                    ' The assignment narrows GanttItem to TaskItem implicitly; the ItemType test
                    ' above makes that conversion valid.
                    Dim childKsGanttTask As TaskItem = childItem

                    'clear any link to hammock
                    If childKsGanttTask.Dependencies.Count > 0 Then
                        ' As in the hammock method, only the first dependency on the hammock is
                        ' removed, and the loop then exits before the index can run past the end.
                        For i As Integer = 0 To childKsGanttTask.Dependencies.Count - 1
                            If childKsGanttTask.Dependencies(i).TaskKey = callingHammockItem.Key Then
                                childKsGanttTask.Dependencies.Remove(childKsGanttTask.Dependencies(i))
                                Exit For
                            End If
                        Next
                    End If

                End If

            ElseIf childItem.ItemType = GanttItemType.Group Then
                ' child is a group

                RecomputeDatesAndDependenciesForGroupUnderHammockTask(childItem, startDate, endDate, callingHammockItem)

            End If

        Next
    End Sub

    ''' <summary>
    ''' Obtains the identifier of an existing Gantt item (task or group) by its position in the Gantt diagram.
    ''' </summary>
    ''' <returns>The identifier of the found item.</returns>
    Private Function GetGanttItemIdentifierAtPosition(RowPosition As Integer) _
        As String Implements Ixdaza.UserApi.IGantt.GetGanttItemIdentifierAtPosition
        ' Returns the key of the item at the given row index of the diagram, the same index
        ' GanttItemInfo.RowPosition reports. Only the open form is checked. A row with no item and
        ' any lookup failure both end in an IxdazaApiException.
        Dim result As String = ""

        ' Estimate is open?
        If IsNothing(_Estimate._InterfaceFrmEstimate) Then
            Dim ErrMsg As String = "GetGanttItemIdentifierAtPosition must be called from an open estimate!"
            Dim ErrNum As Integer = ApiErrorCode.MustBeCalledFromOpenedEstimate
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetGanttItemIdentifierAtPosition", ErrMsg)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        Try
            Dim ItemResult As GanttItem = _GanttDiagram.ItemByRowIndex(RowPosition)
            ' ItemByRowIndex gives Nothing for a row with no item; that case is turned into
            ' NoGanttItemAtPosition here.
            If Not IsNothing(ItemResult) Then
                result = ItemResult.Key
            Else
                Dim ErrMsg As String = String.Format("No Gantt item match row number {0}!", RowPosition.ToString)
                Dim ErrNum As Integer = ApiErrorCode.NoGanttItemAtPosition
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetGanttItemIdentifierAtPosition", ErrMsg)
                Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
            End If
        Catch uex As Exception
            Dim ErrMsg As String = String.Format("Cannot get Gantt item identifier whose row number is {0}!", RowPosition.ToString) & vbCrLf & vbCrLf _
                & uex.Message
            Dim ErrNum As Integer = ApiErrorCode.CannotGetGanttItemIdentifierAtPosition
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetGanttItemIdentifierAtPosition", ErrMsg)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum, uex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Builds one item-info for a task or group key, with the same field mapping as
    ''' GetAllGanttItems. Tasks are tried first; when the task lookup throws, the group lookup runs
    ''' inside the Catch. If that throws too, the outer Catch reports
    ''' CannotGetGanttItemFromIdentifier.
    ''' </summary>
    Private Function GetGanttItemFromIdentifier(uniqueIdentifier As String) As Ixdaza.UserApi.IGanttItemInfo _
        Implements Ixdaza.UserApi.IGantt.GetGanttItemFromIdentifier
        ' Estimate is open?
        If IsNothing(_Estimate._InterfaceFrmEstimate) Then
            Dim ErrMsg As String = "GetGanttItemFromIdentifier must be called from an open estimate!"
            Dim ErrNum As Integer = ApiErrorCode.MustBeCalledFromOpenedEstimate
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetGanttItemFromIdentifier", ErrMsg)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        Dim result As Ixdaza.UserApi.IGanttItemInfo = Nothing

        Try
            ' get from task :
            Dim TaskItemResult As GanttItem = Nothing
            Try
                TaskItemResult = _GanttDiagram.Tasks.Item(uniqueIdentifier)
            Catch
                ' get from group : 
                TaskItemResult = _GanttDiagram.Groups.Item(uniqueIdentifier)
            End Try

            If Not IsNothing(TaskItemResult) Then
                ' The fields shared by tasks and groups are set first; the branch below fills the
                ' rest according to ItemType.
                result = New GanttItemInfo(TaskItemResult.ParentItemKey, TaskItemResult.RowIndex)
                result.UniqueIdentifier = TaskItemResult.Key
                result.DescriptionText = TaskItemResult.Text
                result.StartDate = TaskItemResult.StartDate
                result.EndDate = TaskItemResult.EndDate
                result.DurationInDays = TaskItemResult.DurationDays

                ' translate position on screen in a position (if kind of WBS Orientation)
                If _GanttShownAsWBS Then
                    ' Same parsing as GetAllGanttItems: a stored " 2.5" becomes 2.5, and a missing
                    ' or non-numeric value leaves the row order at 0.
                    Dim PositionOnScreen As String =
                            ReplaceDotBySeparator(NeverNull(TaskItemResult.GetProperty("PositionOnScreen")).Trim)
                    If IsNumeric(PositionOnScreen) Then
                        result.RowOrderForWbsOrientedDiagram = CDbl(PositionOnScreen)
                    End If
                End If

                ' Groups get the same fixed values as in GetAllGanttItems, but their owner is
                ' still decoded from the stored property.
                If TaskItemResult.ItemType = GanttItemType.Group Then
                    ' If item is a group :
                    result.IsGroup = True
                    result.ASAP = False
                    ' Same owner decoding as in GetAllGanttItems: the UserPath prefix is stripped,
                    ' and an owner outside it becomes "".
                    Dim CurrentOwner As String = CStr(TaskItemResult.GetProperty("Owner"))
                    If Not CurrentOwner Is Nothing Then
                        If CurrentOwner.StartsWith(_Estimate.UserPath) Then
                            If _Estimate.UserPath <> "" Then
                                result.Owner = Mid(CurrentOwner, Len(_Estimate.UserPath) + 1)
                            Else
                                result.Owner = CurrentOwner
                            End If
                        Else
                            result.Owner = ""
                        End If
                    Else
                        result.Owner = ""
                    End If
                    result.IsMilestone = False
                    result.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsStatic
                    result.DurationType = Ixdaza.UserApi.GanttTaskDurationType.IsFullWorkingDays
                    result.TaskRelations = Nothing
                Else
                    ' If item is a task :
                    result.IsGroup = False
                    ' Implicit narrowing from GanttItem to TaskItem, valid because the ItemType
                    ' test sent groups to the other branch.
                    Dim FinalTaskItemResult As TaskItem = TaskItemResult
                    result.ASAP = FinalTaskItemResult.ASAP
                    Dim CurrentOwner As String = CStr(FinalTaskItemResult.GetProperty("Owner"))
                    If Not CurrentOwner Is Nothing Then
                        If CurrentOwner.StartsWith(_Estimate.UserPath) Then
                            If _Estimate.UserPath <> "" Then
                                result.Owner = Mid(CurrentOwner, Len(_Estimate.UserPath) + 1)
                            Else
                                result.Owner = CurrentOwner
                            End If
                        Else
                            result.Owner = ""
                        End If
                    Else
                        result.Owner = ""
                    End If

                    result.IsMilestone = FinalTaskItemResult.IsMilestone

                    Select Case FinalTaskItemResult.TaskType
                        Case TaskItem.TaskTypes.Manual
                            result.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsStatic
                        Case TaskItem.TaskTypes.Fixed_Duration
                            result.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration
                        Case TaskItem.TaskTypes.Fixed_Units
                            result.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedUnits
                        Case TaskItem.TaskTypes.Fixed_Work
                            result.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedWork
                        Case Else
                            result.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsStatic
                    End Select

                    Select Case FinalTaskItemResult.DurationType
                        Case TaskItem.DurationTypes.Hours
                            result.DurationType = Ixdaza.UserApi.GanttTaskDurationType.IsWorkingHours
                        Case Else
                            result.DurationType = Ixdaza.UserApi.GanttTaskDurationType.IsFullWorkingDays
                    End Select

                    ' get relations : 
                    result.TaskRelations = GetRelationsFromTask(FinalTaskItemResult)
                    ' Runs after DurationMode was set from TaskType, so a hammock marker can
                    ' overwrite it with IsHammock.
                    GetHammockDataFromTask(FinalTaskItemResult, result)
                End If
            Else
                Dim ErrMsg As String = String.Format("No Gantt item match the identifier {0}!", uniqueIdentifier)
                Dim ErrNum As Integer = ApiErrorCode.NoGanttItemWithIdentifier
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetGanttItemFromIdentifier", ErrMsg)
                Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
            End If
        Catch uex As Exception
            ' Reported under CannotGetGanttItemFromIdentifier, with the underlying message
            ' appended after a blank line.
            Dim ErrMsg As String = String.Format("Cannot get Gantt item whose identifier is {0}!", uniqueIdentifier) & vbCrLf & vbCrLf _
                & uex.Message
            Dim ErrNum As Integer = ApiErrorCode.CannotGetGanttItemFromIdentifier
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetGanttItemFromIdentifier", ErrMsg)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' EmptyGantt : Removes all tasks and groups from the Gantt diagram.
    ''' </summary>
    ''' <param name="postConfirmationMessage">posts a confirmation message if set to True</param>
    Private Function EmptyGantt(postConfirmationMessage As Boolean) As Boolean Implements Ixdaza.UserApi.IGantt.EmptyGantt
        ' Is current estimate readonly (freeze) ? 
        If _ClassIsReadOnly Then
            ' Write methods check read-only before the open form, so a read-only instance fails
            ' here first. Both checks register their messages under "EmptyGanttWithConfirmation".
            Dim errorMsg As String = "Cannot write to Gantt in this context!"
            ErrorHandling.SetGlobalErrorMessageIfEmpty("EmptyGanttWithConfirmation", errorMsg)
            Dim errorNum As Integer = ApiErrorCode.GanttIsReadOnly
            Throw New Ixdaza.UserApi.IxdazaApiException(errorMsg, errorNum)
        End If

        ' Estimate is open?
        If IsNothing(_Estimate._InterfaceFrmEstimate) Then
            Dim errorMsg As String = "Must be called from an open estimate!"
            ErrorHandling.SetGlobalErrorMessageIfEmpty("EmptyGanttWithConfirmation", errorMsg)
            Dim errorNum As Integer = ApiErrorCode.MustBeCalledFromOpenedEstimate
            Throw New Ixdaza.UserApi.IxdazaApiException(errorMsg, errorNum)
        End If

        ' Selects every item and lets the diagram's Delete remove the selection, replacing
        ' whatever the user had selected. With postConfirmationMessage False, the macro flag is
        ' set first and True is returned whatever Delete reports. With True, a deleted count of 0
        ' returns False. The Finally clears the flag in both cases. This method does not call
        ' SetModified or set MustBeSaved itself.
        Try
            ' Empty Gantt :
            If postConfirmationMessage = False Then
                ' --- the next lines are needed to avoid dependent item to prompt its parent when the item is moved in Gantt 
                _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
            End If
            _GanttDiagram.SelectAll()
            Dim NbDeletedItems As Integer = _GanttDiagram.Delete()
            If postConfirmationMessage = False Then
                Return True
            Else
                If NbDeletedItems = 0 Then
                    Return False
                Else
                    Return True
                End If
            End If
        Catch uex As Exception
            ' The original exception is kept as the inner exception, with its message on the line
            ' after the API message.
            Dim ErrMsg As String = "Cannot delete all Gantt tasks!" & vbCrLf & uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("EmptyGantt", ErrMsg)
            Dim ErrNum As Integer = ApiErrorCode.CannotEmptyGantt
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum, uex)
        Finally
            ' --- the next lines are needed to avoid dependent item to prompt its parent when the item is moved in Gantt 
            _Estimate._InterfaceFrmEstimate._CalledFromMacros = False

        End Try
    End Function

    ''' <summary>
    ''' Removes one task or group by key after an optional Yes/No prompt whose default button is No.
    ''' A declined prompt returns False with nothing changed. A removal returns True after marking
    ''' the diagram and estimate modified. An unknown key raises NoGanttItemWithIdentifier.
    ''' </summary>
    Private Function RemoveGanttItem(showConfirmationMessage As Boolean, uniqueIdentifier As String) _
        As Boolean Implements Ixdaza.UserApi.IGantt.RemoveGanttItem
        ' Is current estimate readonly (freeze) ? 
        If _ClassIsReadOnly Then
            Dim errorMsg As String = "Cannot write to Gantt in this context!"
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveGanttItem", errorMsg)
            Dim errorNum As Integer = ApiErrorCode.GanttIsReadOnly
            Throw New Ixdaza.UserApi.IxdazaApiException(errorMsg, errorNum)
        End If

        ' Estimate is open?
        If IsNothing(_Estimate._InterfaceFrmEstimate) Then
            Dim errorMsg As String = "Must be called from an open estimate!"
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveGanttItem", errorMsg)
            Dim errorNum As Integer = ApiErrorCode.MustBeCalledFromOpenedEstimate
            Throw New Ixdaza.UserApi.IxdazaApiException(errorMsg, errorNum)
        End If

        Dim ErrMsg As String = ""

        ' Gets item to remove: 
        Dim TaskToRemove As TaskItem = Nothing
        Dim GroupToRemove As GroupItem = Nothing
        ' Task key lookup first; groups are only searched when no task matched. Lookup exceptions
        ' are swallowed and leave the variables Nothing.
        Try
            TaskToRemove = _GanttDiagram.Tasks.Item(uniqueIdentifier)
        Catch
        End Try
        If IsNothing(TaskToRemove) Then
            Try
                GroupToRemove = _GanttDiagram.Groups.Item(uniqueIdentifier)
            Catch
            End Try
        End If

        ' itemName appears only in the error message built if the removal fails.
        If Not IsNothing(TaskToRemove) OrElse Not IsNothing(GroupToRemove) Then
            ' Asks if to remove:
            Dim itemName As String = String.Format("{0} ({1})", uniqueIdentifier,
                                                    If(IsNothing(GroupToRemove), TaskToRemove.Text,
                                                       GroupToRemove.Text))
            If showConfirmationMessage Then
                ' Any answer other than Yes returns False before the flag is set or anything is
                ' removed.
                If QDAPI.Common.MsgBox("Are you sure you want to delete the selected task?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2,
                          "Delete selected task?", MsgBoxResult.No) <> MsgBoxResult.Yes Then
                    Return False
                End If
            End If

            Try
                ' --- the next lines are needed to avoid dependent item to prompt its parent when the item is moved in Gantt 
                _Estimate._InterfaceFrmEstimate._CalledFromMacros = True

                ' The collection is scanned for the very object found above, and it is removed by
                ' reference. Exit For stops the enumeration right after the collection changes.
                If Not IsNothing(TaskToRemove) Then
                    For Each CurrentTask As TaskItem In _GanttDiagram.Tasks
                        If CurrentTask Is TaskToRemove Then
                            _GanttDiagram.Tasks.Remove(CurrentTask)
                            Exit For
                        End If
                    Next CurrentTask
                Else
                    ' Is it a group ?
                    If Not IsNothing(GroupToRemove) Then
                        For Each CurrentGroup As GroupItem In _GanttDiagram.Groups
                            If CurrentGroup Is GroupToRemove Then
                                _GanttDiagram.Groups.Remove(CurrentGroup)
                                Exit For
                            End If
                        Next CurrentGroup
                    End If
                End If
            Catch uex As Exception
                ErrMsg = String.Format("Cannot delete Gantt item {0}!", itemName) & vbCrLf & vbCrLf & uex.Message
                ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveGanttItem", ErrMsg)
                Dim ErrNum As Integer = ApiErrorCode.CannotDeleteGanttItem
                Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum, uex)
            Finally
                _Estimate._InterfaceFrmEstimate._CalledFromMacros = False

            End Try

        Else
            ' Obtains error message:
            ErrMsg = String.Format("Cannot get Gantt item whose reference is: {0}!", uniqueIdentifier)
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveGanttItem", ErrMsg)
            Dim ErrNum As Integer = ApiErrorCode.NoGanttItemWithIdentifier
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        ' Reached only after a removal attempt that did not throw; a declined prompt returned
        ' earlier without marking anything.
        _GanttDiagram.SetModified()
        _Estimate.MustBeSaved = True

        Return True
    End Function

    ''' <summary>
    ''' This overload always asks for confirmation before removing.
    ''' </summary>
    Private Function RemoveGanttItem(uniqueIdentifier As String) As Boolean Implements Ixdaza.UserApi.IGantt.RemoveGanttItem
        Return RemoveGanttItem(True, uniqueIdentifier)
    End Function

    ''' <summary>
    ''' Returns the flag cached by SetGanttShownAsWBS, not a fresh read of the project property.
    ''' </summary>
    Public Function GanttDisplaysAsWBS() As Boolean Implements ILegacyQdvGantt.GanttDisplaysAsWBS, Ixdaza.UserApi.IGantt.DisplaysAsWbs
        Return _GanttShownAsWBS
    End Function

    Private Sub SetGanttShownAsWBS()
        ' Looks if the Gantt diagram is a WBS one :
        Dim TestGanttBehavior As Object = _GanttDiagram?.Project.GetProperty("Behavior")
        ' The diagram counts as WBS-oriented only when the project's "Behavior" property is "WBS".
        ' A missing property, or no diagram (a version other than 0), counts as not WBS.
        If Not IsNothing(TestGanttBehavior) Then
            ' Only the exact text "WBS" counts; a value such as " WBS" with a leading space does
            ' not, because the text is not trimmed before comparing.
            If CStr(TestGanttBehavior) = "WBS" Then
                _GanttShownAsWBS = True
            Else
                _GanttShownAsWBS = False
            End If
        Else
            _GanttShownAsWBS = False
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless the diagram is WBS-oriented; otherwise the renumbering is delegated to
    ''' the estimate's CheckAndRenumberGanttTasks.
    ''' </summary>
    Public Sub RenumberAllGanttTasksAccordingToCurrentDisplayOrder() Implements ILegacyQdvGantt.RenumberAllGanttTasksAccordingToCurrentDisplayOrder,
                                                                               Ixdaza.UserApi.IGantt.RenumberAllGanttTasksAccordingToCurrentDisplayOrder
        If GanttDisplaysAsWBS() Then
            _Estimate.CheckAndRenumberGanttTasks()
        End If
    End Sub

    ''' <summary>
    ''' Copies an item-info onto an existing diagram item for WriteItemToGanttDiagram's modify
    ''' paths. Tasks get dates, ASAP, milestone, task type, duration, relations, derived properties
    ''' and hammock data, in that order; groups get none of these. Text, owner, parent and, in WBS
    ''' mode, row order are then written for both kinds.
    ''' </summary>
    Private Sub UpdateItemInGanttDiagram(ByRef ItemToModify As GanttItem, isAGroup As Boolean, Task As Ixdaza.UserApi.IGanttItemInfo)
        ' MainFinalItem : If it's a group : cast to group item / if not : to task item 
        If isAGroup = False Then
            ItemToModify = CType(ItemToModify, TaskItem)
            ' The start is first set to now, so a start date the item refuses, with the error
            ' swallowed by the Catch below, leaves the task starting now rather than at its old
            ' date.
            ItemToModify.StartDate = Now
            Try
                ItemToModify.StartDate = Task.StartDate
            Catch
            End Try
            ' A positive DurationInDays wins over EndDate: a start on day 10 with 2.5 days ends on
            ' day 12 at midday. Otherwise EndDate is used only when it lies after the start; an
            ' earlier or equal EndDate leaves the current end unchanged.
            If Task.DurationInDays > 0 Then
                ItemToModify.EndDate = ItemToModify.StartDate.AddDays(Task.DurationInDays)
            Else
                Try
                    If Task.EndDate > Task.StartDate Then ItemToModify.EndDate = Task.EndDate
                Catch
                End Try
            End If
            Dim FinalItemToModify As TaskItem = CType(ItemToModify, TaskItem)
            FinalItemToModify.ASAP = Task.ASAP
            FinalItemToModify.IsMilestone = Task.IsMilestone


            ' IsHammock maps to Manual scheduling, with the hammock span applied later by
            ' SetHammockDataInTask. When hammocks are not allowed, an ArgumentException is raised,
            ' which WriteItemToGanttDiagram wraps. Any mode not listed becomes Manual.
            Select Case Task.DurationMode
                Case Ixdaza.UserApi.GanttTaskDurationMode.IsHammock
                    If HammockTasksAllowed Then
                        FinalItemToModify.TaskType = TaskItem.TaskTypes.Manual
                    Else
                        Throw New ArgumentException("Item", "Hammock tasks are not allowed in this estimate (as set in the Editing options).")
                    End If
                Case Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration
                    FinalItemToModify.TaskType = TaskItem.TaskTypes.Fixed_Duration
                Case Ixdaza.UserApi.GanttTaskDurationMode.IsFixedUnits
                    FinalItemToModify.TaskType = TaskItem.TaskTypes.Fixed_Units
                Case Ixdaza.UserApi.GanttTaskDurationMode.IsFixedWork
                    FinalItemToModify.TaskType = TaskItem.TaskTypes.Fixed_Work
                Case Else
                    FinalItemToModify.TaskType = TaskItem.TaskTypes.Manual
            End Select

            ' A fixed duration is applied only in IsFixedDuration mode and only when the rounded
            ' value is positive. CInt rounds halves to even: 0.5 days becomes 12 hours, 2.5 days
            ' gives 2 days and 3.5 days gives 4. A duration of 0.01 days gives CInt(0.24) = 0
            ' hours and is not applied.
            Select Case Task.DurationType
                Case Ixdaza.UserApi.GanttTaskDurationType.IsWorkingHours
                    FinalItemToModify.DurationType = TaskItem.DurationTypes.Hours
                    If Task.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration AndAlso CInt(Task.DurationInDays * 24) > 0 Then
                        FinalItemToModify.Duration = New TimeSpan(CInt(Task.DurationInDays * 24), 0, 0)
                    End If
                Case Else
                    FinalItemToModify.DurationType = TaskItem.DurationTypes.Days
                    If Task.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration AndAlso CInt(Task.DurationInDays) > 0 Then
                        FinalItemToModify.Duration = New TimeSpan(CInt(Task.DurationInDays), 0, 0, 0)
                    End If
            End Select

            ' set relations : 
            SetRelationsInTask(Task, FinalItemToModify)

            ' adapt ALL the properties of ALL the tasks !
            QDAPI.Common.GanttToProperties(FinalItemToModify)

            ' set hammocks data
            SetHammockDataInTask(Task, FinalItemToModify)

        Else
            ' Groups take no dates or scheduling values from the item; only the shared fields
            ' below are written.
            ItemToModify = CType(ItemToModify, GroupItem)

        End If

        ItemToModify.Text = Task.DescriptionText
        ' The owner is stored as UserPath followed by the trimmed caller owner, the form the
        ' readers strip back. An empty owner stores UserPath alone, which the readers return as
        ' "".
        ItemToModify.SetProperty("Owner", _Estimate.UserPath & Task.Owner.Trim)
        ' A parent key the diagram rejects is ignored, and the item keeps its previous parent.
        Try
            ItemToModify.ParentItemKey = Task.ParentIdentifier
        Catch
        End Try

        ' Set row order if estimate is a WBS one :
        If _GanttShownAsWBS Then
            ' A row order of 0 or less leaves the stored position untouched, so an item built from
            ' GetNewItem keeps its position unless the caller sets one.
            If Task.RowOrderForWbsOrientedDiagram > 0 Then
                ' Stored with a leading space and a dot decimal whatever the culture: 2.5 under a
                ' comma culture formats as "2,5" and is stored as " 2.5".
                ItemToModify.SetProperty("PositionOnScreen", " " & AlwaysADot(Task.RowOrderForWbsOrientedDiagram.ToString))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Makes stored positions independent of culture by turning every comma into a dot;
    ''' ReplaceDotBySeparator undoes this on reading.
    ''' </summary>
    Private Function AlwaysADot(Data As String) As String
        If Data.Contains(",") Then Data = Data.Replace(",", ".")
        Return Data
    End Function

    ''' <summary>
    ''' Turns a stored dot or comma decimal into the current culture's separator so that IsNumeric
    ''' and CDbl accept it. With separator ",", the stored "2.5" becomes "2,5". A value with neither
    ''' character is returned trimmed.
    ''' </summary>
    Private Function ReplaceDotBySeparator(Data As String) As String
        Dim TheResult As String = Data.Trim
        If Data.Contains(".") Then TheResult = Data.Replace(".", DecimalSeparator)
        If Data.Contains(",") Then TheResult = Data.Replace(",", DecimalSeparator)
        Return TheResult
    End Function

    ''' <summary>
    ''' Gives "" for a missing property and the value's text otherwise, so the Trim that follows
    ''' always has a string to work on.
    ''' </summary>
    Private Function NeverNull(MyObject As Object) As String
        If IsNothing(MyObject) Then
            Return ""
        Else
            Return MyObject.ToString
        End If
    End Function

    ''' <summary>
    ''' WriteItemToGanttDiagram : Adds an existing task or phase to the Gantt diagram, OR modify an existing Gantt task or Gantt phase
    ''' </summary>
    ''' <returns>If it's a new task or phase, returns the uniqueIdentifier of the created task or phase, otherwise returns the uniqueIdentifierOfTheTaskToWork</returns>
    Private Function WriteItemToGanttDiagram(Item As Ixdaza.UserApi.IGanttItemInfo,
                                             Optional existingItemUniqueIdentifier As String = "") _
        As String Implements Ixdaza.UserApi.IGantt.WriteItemToGanttDiagram
        ' Creates a task or group when existingItemUniqueIdentifier is empty, and updates the
        ' existing one otherwise; Item.IsGroup chooses between tasks and groups. Returns the new
        ' key, the given key after an update, or "" when the given key matches no item of that
        ' kind. After any path that does not throw, the estimate's Gantt properties are adapted
        ' and the diagram and estimate are marked modified.
        Dim ResultUniqueIdentifier As String = ""

        ' Is current estimate readonly (freeze) ? 
        If _ClassIsReadOnly Then
            Dim errorMsg As String = "Cannot write to Gantt in this context!"
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteItemToGanttDiagram", errorMsg)
            Dim errorNum As Integer = ApiErrorCode.GanttIsReadOnly
            Throw New Ixdaza.UserApi.IxdazaApiException(errorMsg, errorNum)
        End If

        Try
            If Item.IsGroup = False Then
                If existingItemUniqueIdentifier = "" Then

                    ' --- Create task
                    Dim StartDateForCall As Date = Item.StartDate
                    ' The new task's end follows the same rule as UpdateItemInGanttDiagram. A
                    ' start on day 10 with DurationInDays 3 ends on day 13. With no duration and
                    ' an EndDate not after the start, the task is created with its end equal to
                    ' its start.
                    Dim DurationDaysForCall As Double = Item.DurationInDays
                    Dim EndDateComputed As Date = StartDateForCall
                    If DurationDaysForCall > 0 Then
                        EndDateComputed = StartDateForCall.AddDays(DurationDaysForCall)
                    Else
                        If Item.EndDate > StartDateForCall Then
                            EndDateComputed = Item.EndDate
                        End If
                    End If
                    Dim NewTaskItem As TaskItem = Nothing
                    ' --- the next line is needed to avoid dependent item to prompt its parent when the item is moved in Gantt 
                    _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
                    ' The flag is held only while the task is added and placed; the Finally clears
                    ' it before the remaining properties are set.
                    Try
                        NewTaskItem = _GanttDiagram.AddTask(StartDateForCall, EndDateComputed,
                                                            Item.DescriptionText)
                        ' Set parent task index 
                        NewTaskItem.ParentItemKey = Item.ParentIdentifier


                        ' Set row order if estimate is a WBS one :
                        If Me._GanttShownAsWBS Then
                            If Item.RowOrderForWbsOrientedDiagram > 0 Then
                                NewTaskItem.SetProperty("PositionOnScreen",
                                                        " " &
                                                        AlwaysADot(Item.RowOrderForWbsOrientedDiagram.ToString))
                            End If

                        End If
                    Catch
                    Finally
                        _Estimate._InterfaceFrmEstimate._CalledFromMacros = False
                    End Try

                    ' Properties after creation are set in the same order as in
                    ' UpdateItemInGanttDiagram: ASAP, owner, milestone, task type, duration,
                    ' relations, derived properties, then hammock data.
                    NewTaskItem.ASAP = Item.ASAP

                    ' write owner: 
                    NewTaskItem.SetProperty("Owner", _Estimate.UserPath & Item.Owner.Trim)

                    ' milestone ? 
                    NewTaskItem.IsMilestone = Item.IsMilestone


                    ' Same TaskType mapping as UpdateItemInGanttDiagram, including the
                    ' ArgumentException for IsHammock in an estimate without hammock tasks.
                    Select Case Item.DurationMode
                        Case Ixdaza.UserApi.GanttTaskDurationMode.IsHammock
                            If HammockTasksAllowed Then
                                NewTaskItem.TaskType = TaskItem.TaskTypes.Manual
                            Else
                                Throw New ArgumentException("Item", "Hammock tasks are not allowed in this estimate (as set in the Editing options).")
                            End If
                        Case Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration
                            NewTaskItem.TaskType = TaskItem.TaskTypes.Fixed_Duration
                        Case Ixdaza.UserApi.GanttTaskDurationMode.IsFixedUnits
                            NewTaskItem.TaskType = TaskItem.TaskTypes.Fixed_Units
                        Case Ixdaza.UserApi.GanttTaskDurationMode.IsFixedWork
                            NewTaskItem.TaskType = TaskItem.TaskTypes.Fixed_Work
                        Case Else
                            NewTaskItem.TaskType = TaskItem.TaskTypes.Manual
                    End Select

                    ' Same duration rule as UpdateItemInGanttDiagram: only IsFixedDuration applies
                    ' a duration, rounded with CInt and applied only when positive.
                    Select Case Item.DurationType
                        Case Ixdaza.UserApi.GanttTaskDurationType.IsWorkingHours
                            NewTaskItem.DurationType = TaskItem.DurationTypes.Hours
                            If Item.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration AndAlso CInt(Item.DurationInDays * 24) > 0 Then
                                NewTaskItem.Duration = New TimeSpan(CInt(Item.DurationInDays * 24), 0, 0)
                            End If
                        Case Else
                            NewTaskItem.DurationType = TaskItem.DurationTypes.Days
                            If Item.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration AndAlso CInt(Item.DurationInDays) > 0 Then
                                NewTaskItem.Duration = New TimeSpan(CInt(Item.DurationInDays), 0, 0, 0)
                            End If
                    End Select

                    ' set relations : 
                    SetRelationsInTask(Item, NewTaskItem)

                    ' adapt ALL the properties of ALL the tasks !
                    QDAPI.Common.GanttToProperties(NewTaskItem)

                    ' set hammocks data
                    SetHammockDataInTask(Item, NewTaskItem)

                    ' The key is the one the diagram assigned when the task was added, and it is
                    ' what the caller gets back.
                    ResultUniqueIdentifier = NewTaskItem.Key


                Else
                    ' --- Modify task
                    Dim TaskItemToModify As TaskItem = Nothing
                    ' --- the next lines are needed to avoid dependent item to prompt its parent when the item is moved in Gantt 
                    _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
                    ' Lookup exceptions are swallowed, so an unknown key leaves TaskItemToModify
                    ' Nothing and the result "".
                    Try
                        TaskItemToModify = _GanttDiagram.Tasks.Item(existingItemUniqueIdentifier)
                    Catch
                    Finally
                        _Estimate._InterfaceFrmEstimate._CalledFromMacros = False
                    End Try


                    If Not IsNothing(TaskItemToModify) Then
                        UpdateItemInGanttDiagram(TaskItemToModify, False, Item)
                        ResultUniqueIdentifier = existingItemUniqueIdentifier
                    End If
                End If
            Else
                ' --- If it's a group :
                If existingItemUniqueIdentifier = "" Then

                    ' --- Create Group
                    ' --- the next line is needed to avoid dependent item to prompt its parent when the item is moved in Gantt 
                    _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
                    Dim NewGroupItem As GroupItem = Nothing
                    Try
                        ' Groups are created from their description only; parent, position and
                        ' owner are set afterwards inside the same Try.
                        NewGroupItem = _GanttDiagram.AddGroup(Item.DescriptionText)


                        NewGroupItem.ParentItemKey = Item.ParentIdentifier
                        If _GanttShownAsWBS Then
                            If Item.RowOrderForWbsOrientedDiagram > 0 Then
                                NewGroupItem.SetProperty("PositionOnScreen",
                                                         " " &
                                                         AlwaysADot(Item.RowOrderForWbsOrientedDiagram.ToString))
                            End If
                        End If
                        ' Owner stored in the same UserPath-prefixed form as for tasks, so the
                        ' readers decode group owners the same way.
                        NewGroupItem.SetProperty("Owner", _Estimate.UserPath & Item.Owner.Trim)
                    Catch
                    Finally
                        _Estimate._InterfaceFrmEstimate._CalledFromMacros = False
                    End Try

                    ResultUniqueIdentifier = NewGroupItem.Key
                Else
                    ' --- Modify group
                    Dim GroupItemToModify As GroupItem = Nothing
                    ' --- the next lines are needed to avoid dependent item to prompt its parent when the item is moved in Gantt 
                    _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
                    Try
                        GroupItemToModify = _GanttDiagram.Groups.Item(existingItemUniqueIdentifier)
                    Catch
                    Finally
                        _Estimate._InterfaceFrmEstimate._CalledFromMacros = False
                    End Try
                    If Not IsNothing(GroupItemToModify) Then
                        ' isAGroup True skips every task-only step in UpdateItemInGanttDiagram.
                        UpdateItemInGanttDiagram(GroupItemToModify, True, Item)
                        ResultUniqueIdentifier = existingItemUniqueIdentifier
                    End If
                End If
            End If
        Catch uex As Exception
            ' Errors are registered under "WriteTaskToGantt" and rethrown with the original as
            ' inner exception. The property adaptation and modified flags below are then skipped.
            Dim ErrMsg As String = "Cannot write to Gantt Item" & vbCrLf & vbCrLf & uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteTaskToGantt", ErrMsg)
            Dim ErrNum As Integer = ApiErrorCode.CannotWriteItemToGanttDiagram
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum, uex)
        End Try

        ' Adapt total properties
        QDAPI.Common.AdaptAllGanttProperties(_Estimate)

        ' Set modified
        _GanttDiagram.SetModified()
        _Estimate.MustBeSaved = True

        Return ResultUniqueIdentifier
    End Function

    ''' <summary>
    ''' RefreshGanttDiagram : Forces the Gantt diagram to be refreshed
    ''' </summary>
    Public Sub RefreshGanttDiagram() Implements ILegacyQdvGantt.RefreshGanttDiagram, Ixdaza.UserApi.IGantt.RefreshGanttDiagram
        ' Suspends layout, lets the diagram reposition items, updates and redraws the diagram and
        ' the grid, then resumes layout. Every exception in this sequence is swallowed, and the
        ' Finally clears the macro flag set just before the Try.
        _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
        Try
            GanttSuspendLayout()
            _GanttDiagram.AutoMoveItems()
            _GanttDiagram.Update()
            _GanttDiagram.Refresh()
            _GanttDataGrid.Refresh()
            GanttResumeLayout()
        Catch
        Finally
            _Estimate._InterfaceFrmEstimate._CalledFromMacros = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds item-infos for the current selection in the order the diagram returns it. Returns
    ''' Nothing when the diagram has no selection collection, and otherwise a list that may be
    ''' empty. Errors are registered under "GetAllGanttItems".
    ''' </summary>
    Private Function GetSelectedGanttItems() As List(Of Ixdaza.UserApi.IGanttItemInfo) Implements Ixdaza.UserApi.IGantt.GetSelectedGanttItems
        ' Estimate is open?
        If IsNothing(_Estimate._InterfaceFrmEstimate) Then
            Dim ErrMsg As String = "GetAllGanttTasks must be called from an open estimate!"
            Dim ErrNum As Integer = ApiErrorCode.MustBeCalledFromOpenedEstimate
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetAllGanttItems", ErrMsg)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        Dim ItemsCollection As New List(Of Ixdaza.UserApi.IGanttItemInfo)

        ' get tasks : 
        If Not IsNothing(_GanttDiagram.SelectedItems) Then
            Try
                For Each CurrentSelectedItem As GanttItem In _GanttDiagram.SelectedItems
                    Dim NewItemGanttProperty As Ixdaza.UserApi.IGanttItemInfo =
                            New GanttItemInfo(CurrentSelectedItem.ParentItemKey, CurrentSelectedItem.RowIndex)
                    NewItemGanttProperty.UniqueIdentifier = CurrentSelectedItem.Key
                    NewItemGanttProperty.DescriptionText = CurrentSelectedItem.Text
                    NewItemGanttProperty.StartDate = CurrentSelectedItem.StartDate
                    NewItemGanttProperty.EndDate = CurrentSelectedItem.EndDate
                    NewItemGanttProperty.DurationInDays = CurrentSelectedItem.DurationDays

                    ' translate position on screen in a position (if kind of WBS Orientation)
                    If Me._GanttShownAsWBS Then
                        ' Same position parsing as GetAllGanttItems; a missing or non-numeric
                        ' value leaves the row order at 0.
                        Dim PositionOnScreen As String =
                                ReplaceDotBySeparator(NeverNull(CurrentSelectedItem.GetProperty("PositionOnScreen")).Trim)
                        If IsNumeric(PositionOnScreen) Then
                            NewItemGanttProperty.RowOrderForWbsOrientedDiagram = CDbl(PositionOnScreen)
                        End If
                    End If

                    ' Tasks get type, duration, relations and hammock data mapped as in
                    ' GetAllGanttItems; groups get the same fixed values as there.
                    If CurrentSelectedItem.ItemType = GanttItemType.Task Then
                        NewItemGanttProperty.IsGroup = False
                        Dim FinalSelectedItem As TaskItem = CurrentSelectedItem

                        Select Case FinalSelectedItem.TaskType
                            Case TaskItem.TaskTypes.Manual
                                NewItemGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsStatic
                            Case TaskItem.TaskTypes.Fixed_Duration
                                NewItemGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration
                            Case TaskItem.TaskTypes.Fixed_Units
                                NewItemGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedUnits
                            Case TaskItem.TaskTypes.Fixed_Work
                                NewItemGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsFixedWork
                            Case Else
                                NewItemGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsStatic
                        End Select

                        Select Case FinalSelectedItem.DurationType
                            Case TaskItem.DurationTypes.Hours
                                NewItemGanttProperty.DurationType = Ixdaza.UserApi.GanttTaskDurationType.IsWorkingHours
                            Case Else
                                NewItemGanttProperty.DurationType = Ixdaza.UserApi.GanttTaskDurationType.IsFullWorkingDays
                        End Select

                        ' get relations : 
                        NewItemGanttProperty.TaskRelations = GetRelationsFromTask(FinalSelectedItem)
                        GetHammockDataFromTask(FinalSelectedItem, NewItemGanttProperty)

                    Else
                        ' This item is a group 
                        NewItemGanttProperty.IsGroup = True
                        NewItemGanttProperty.DurationMode = Ixdaza.UserApi.GanttTaskDurationMode.IsStatic
                        NewItemGanttProperty.DurationType = Ixdaza.UserApi.GanttTaskDurationType.IsFullWorkingDays
                        NewItemGanttProperty.TaskRelations = Nothing
                    End If

                    ' add task to the tasks list : 
                    ItemsCollection.Add(NewItemGanttProperty)
                Next CurrentSelectedItem
            Catch uex As Exception
                Dim ErrMsg As String = "Cannot get Selected Gantt items list!" & vbCrLf & vbCrLf _
                       & uex.Message
                Dim ErrNum As Integer = ApiErrorCode.CannotGetSelectedGanttItems
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetAllGanttItems", ErrMsg)
                Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum, uex)
            End Try
        Else
            Return Nothing
        End If

        Return ItemsCollection
    End Function

    ''' <summary>
    ''' GanttSuspendLayout : Suspends Visual Layout in Gantt to speed up massive Gantt updates
    ''' </summary>
    Public Sub GanttSuspendLayout() Implements ILegacyQdvGantt.GanttSuspendLayout,
                                               Ixdaza.UserApi.IGantt.SuspendLayout
        ' Suspends the diagram and then the grid; GanttResumeLayout resumes them in the same
        ' order. Calls should be paired so that both controls resume after a batch of edits.
        _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
        Try
            _GanttDiagram.SuspendLayout()
            _GanttDataGrid.SuspendLayout()
        Finally
            _Estimate._InterfaceFrmEstimate._CalledFromMacros = False

        End Try
    End Sub

    ''' <summary>
    ''' GanttResumeLayout : Resumes Visual Layout in Gantt 
    ''' </summary>
    Public Sub GanttResumeLayout() Implements ILegacyQdvGantt.GanttResumeLayout,
                                              Ixdaza.UserApi.IGantt.ResumeLayout
        ' Resumes the diagram and then the grid, with the macro flag set only for the duration of
        ' the two calls.
        _Estimate._InterfaceFrmEstimate._CalledFromMacros = True
        Try
            _GanttDiagram.ResumeLayout()
            _GanttDataGrid.ResumeLayout()
        Finally
            _Estimate._InterfaceFrmEstimate._CalledFromMacros = False

        End Try
    End Sub

    ''' <summary>
    ''' Binds the instance to the caller's current estimate. Version 0 takes the estimate's live
    ''' diagram and the form's grid, so the form must already be open, and makes the class writable.
    ''' Any other version stays read-only with no diagram. The hammock option is read for every
    ''' version. UpdateClassData runs last because the WBS check reads the diagram assigned above.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.GetGantt instead.")>
    Public Sub New(ByRef CallingQDVEstimate As QDVEstimate, Optional ByVal Version As Integer = 0)
        _CallingQDVEstimate = CallingQDVEstimate
        _Estimate = CallingQDVEstimate.CurrentEstimate
        _Version = Version
        If _Version = 0 Then
            ' This is the current V0 Gantt
            _GanttDiagram = _Estimate.Gantt1
            _GanttDataGrid = _Estimate._InterfaceFrmEstimate.GetGanttDataGrid
            _ClassIsReadOnly = False
        Else
            ' This gantt is a read-only one 
            _ClassIsReadOnly = True
        End If
        ' Determin if hammock tasks are authorized:
        _HammockTasksAllowed = _Estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.HammockTessksAllowed)

        UpdateClassData()
    End Sub

    ''' <summary>
    ''' Saves through the estimate, then clears the diagram's modified state and discards its
    ''' history. MustBeSaved is not changed here.
    ''' </summary>
    Public Sub SaveGanttDiagram() Implements ILegacyQdvGantt.SaveGanttDiagram, Ixdaza.UserApi.IGantt.SaveGanttDiagram
        _Estimate.SaveGantt(True)
        _GanttDiagram.ResetModified()
        _GanttDiagram.HistoryClear()
    End Sub

    ''' <summary>
    ''' Associates a Gantt task to a WBS task.
    ''' </summary>
    ''' <param name="ganttTaskUniqueID" >The unique identifier of an existing Gantt task.</param>
    ''' <param name="WbsTask">An existing WBS ITask object.</param>
    ''' <param name="propagation" >Whether the WBS task's sub-tasks and minutes are filled. Ignored if not adapting a group in a WBS.</param>
    ''' <param name="AdaptParentInWBS">When writing to an existing task in the Wbs, specifies whether the column values of the parent task may have to be modified (if necessary) as a result of performing the task assignation action.</param>
    Private Sub WriteGanttAssignationToWbs(ganttTaskUniqueID As String, WbsTask As Ixdaza.UserApi.ITask,
                                           propagation As Ixdaza.UserApi.GanttTaskAssignationPropagationMode,
                                           Optional AdaptParentInWBS As Boolean = True) Implements Ixdaza.UserApi.IGantt.WriteGanttAssignationToWbs
        ' Estimate is open ? 
        If IsNothing(_Estimate._InterfaceFrmEstimate) Then
            ' Stores the Gantt key in the "KeyInGantt" field of the WBS task identified by
            ' WbsTask.HexID, the only member of WbsTask read here. The propagation mode selects
            ' how far PerformEditFreeField spreads the value, and an unlisted mode maps to
            ' ChildOptions.Current. A False return raises CannotAssignGanttTaskToWbs. No read-only
            ' check is made.
            Dim ErrMsg As String = "WriteGanttAssignationToWBS must be called from an open estimate!"
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteGanttAssignationToWBS", ErrMsg)
            Dim ErrNum As Integer = ApiErrorCode.MustBeCalledFromOpenedEstimate
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If

        ' The default matches the Case Else below, so BranchOnly and any unlisted value both end
        ' as Current.
        Dim PropagationInWbs As QDAPI.Estimate.ChildOptions = QDAPI.Estimate.ChildOptions.Current

        Select Case propagation
            Case Ixdaza.UserApi.GanttTaskAssignationPropagationMode.BranchAndSubBranches
                PropagationInWbs = QDAPI.Estimate.ChildOptions.Childrens
            Case Ixdaza.UserApi.GanttTaskAssignationPropagationMode.BranchAndSubBranchesAndMinutes
                PropagationInWbs = QDAPI.Estimate.ChildOptions.ChildrenAndMinutes
            Case Else
                PropagationInWbs = QDAPI.Estimate.ChildOptions.Current
        End Select

        If Not _Estimate.PerformEditFreeField(ganttTaskUniqueID, "KeyInGantt", WbsTask.HexID,
                                              PropagationInWbs, AdaptParentInWBS, Nothing) Then
            Dim ErrMsg As String = String.Format("Cannot assign Gantt task {0} to WBS!", ganttTaskUniqueID)
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteGanttAssignationToWBS", ErrMsg)
            Dim ErrNum As Integer = ApiErrorCode.CannotAssignGanttTaskToWbs
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, ErrNum)
        End If
        ' Set modified
        _Estimate.MustBeSaved = True

    End Sub

    ''' <summary>
    ''' Trimmed for callers, while stored owners use the untrimmed UserPath as their prefix.
    ''' </summary>
    Public Function GetEstimateRootUserPath() As String Implements ILegacyQdvGantt.GetEstimateRootUserPath,
                                                           Ixdaza.UserApi.IGantt.GetEstimateRootUserPath
        Return _Estimate.UserPath.Trim
    End Function

    ''' <summary>
    ''' Legacy wrapper: clears the ByRef outputs, then calls the two-argument implementation. VB
    ''' prefers the overload that needs no omitted optional parameters, so the call does not
    ''' recurse. An IxdazaApiException yields its Id and message; any other exception yields -1 and
    ''' its message.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.AddChildToGroup instead.")>
    Public Sub AddChildToGroup(IdentifierToParentGroup As String, IdentifierToChildItem As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") Implements ILegacyQdvGantt.AddChildToGroup
        ErrorNumber = 0
        ErrorMessage = ""

        Try
            AddChildToGroup(IdentifierToParentGroup, IdentifierToChildItem)
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("AddChildToGroup", ErrorMessage)
            ErrorNumber = uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("AddChildToGroup", ErrorMessage)
            ErrorNumber = -1
        End Try
    End Sub

    ''' <summary>
    ''' Same wrapper pattern around RemoveAllChildrenFromGroup. Exceptions from ClearChildItems,
    ''' which reach it unwrapped, give -1.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.RemoveAllChildrenFromGroup instead.")>
    Public Sub ClearAllChildFromGroup(IdentifierToParentGroup As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") Implements ILegacyQdvGantt.ClearAllChildFromGroup
        ErrorNumber = 0
        ErrorMessage = ""

        Try
            RemoveAllChildrenFromGroup(IdentifierToParentGroup)
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ClearAllChildFromGroup", ErrorMessage)
            ErrorNumber = uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ClearAllChildFromGroup", ErrorMessage)
            ErrorNumber = -1
        End Try
    End Sub


    ''' <summary>
    ''' The same overload rule sends the single-argument call to the interface implementation. Any
    ''' error gives False, with the code and message in the ByRef outputs.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.EmptyGantt instead.")>
    Public Function EmptyGantt(PostConfirmationMessage As Boolean, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean Implements ILegacyQdvGantt.EmptyGantt

        Try
            Return EmptyGantt(PostConfirmationMessage)
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("EmptyGantt", ErrorMessage)
            ErrorNumber = uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("EmptyGantt", ErrorMessage)
            ErrorNumber = -1
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns the child list, or Nothing after an error with the code and message set.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.GetChildIDsOfGroup instead.")>
    Public Function GetChildIDsOfGroup(IdentifierToParentGroup As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As List(Of String) Implements ILegacyQdvGantt.GetChildIDsOfGroup
        Try
            Return GetChildIDsOfGroup(IdentifierToParentGroup)
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetChildIDsOfGroup", ErrorMessage)
            ErrorNumber = uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetChildIDsOfGroup", ErrorMessage)
            ErrorNumber = -1
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Clears the outputs first, so 0 and "" after the call mean success, including the no-op case
    ''' where the child was not in the group.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.RemoveChildFromGroup instead.")>
    Public Sub RemoveChildFromGroup(IdentifierToParentGroup As String, IdentifierToChildItem As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") Implements ILegacyQdvGantt.RemoveChildFromGroup
        ErrorNumber = 0
        ErrorMessage = ""

        Try
            RemoveChildFromGroup(IdentifierToParentGroup, IdentifierToChildItem)
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveChildFromGroup", ErrorMessage)
            ErrorNumber = uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveChildFromGroup", ErrorMessage)
            ErrorNumber = -1
        End Try
    End Sub

    ''' <summary>
    ''' Every element of the interface list is built as GanttItemInfo, so the legacy conversion
    ''' keeps all of them. Returns Nothing after an error.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.GetAllGanttItems instead.")>
    Public Function GetAllGanttItems(Optional ByRef ErrorNumber As Integer = 0,
                                     Optional ByRef ErrorMessage As String = "") As List(Of GanttItemInfo) Implements ILegacyQdvGantt.GetAllGanttItems

        Try
            Return ConvertToLegacyApi(GetAllGanttItems())
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetAllGanttItems", ErrorMessage)
            ErrorNumber = uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetAllGanttItems", ErrorMessage)
            ErrorNumber = -1
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Converts element by element with TryCast. A Nothing list stays Nothing, and an element of
    ''' another IGanttItemInfo class becomes a Nothing entry, so count and order are kept.
    ''' </summary>
    Private Shared Function ConvertToLegacyApi(sourceData As List(Of Ixdaza.UserApi.IGanttItemInfo)) As List(Of QDVGantt.GanttItemInfo)

        If sourceData Is Nothing Then
            Return Nothing
        End If

        Dim result As New List(Of QDVGantt.GanttItemInfo)
        For Each sourceItem In sourceData
            result.Add(ConvertToLegacyApi(sourceItem))
        Next

        Return result

    End Function

    Private Shared Function ConvertToLegacyApi(sourceData As Ixdaza.UserApi.IGanttItemInfo) As QDVGantt.GanttItemInfo

        Return TryCast(sourceData, QDVGantt.GanttItemInfo)

    End Function

    ''' <summary>
    ''' Returns Nothing after an error, with the code and message in the outputs.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.GetGanttItemFromIdentifier instead.")>
    Public Function GetGanttItemFromIdentifier(UniqueIdentifier As String,
                                               Optional ByRef ErrorNumber As Integer = 0,
                                               Optional ByRef ErrorMessage As String = "") As GanttItemInfo Implements ILegacyQdvGantt.GetGanttItemFromIdentifier
        Try
            Return ConvertToLegacyApi(GetGanttItemFromIdentifier(UniqueIdentifier))
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetGanttItemFromIdentifier", ErrorMessage)
            ErrorNumber = uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetGanttItemFromIdentifier", ErrorMessage)
            ErrorNumber = -1
        End Try
        Return Nothing

    End Function


    ''' <summary>
    ''' Returns "" after an error, with the code and message in the outputs.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.GetGanttItemIdentifierAtPosition instead.")>
    Public Function GetGanttItemIdentifierAtPosition(RowPosition As Integer,
                                                     Optional ByRef ErrorNumber As Integer = 0,
                                                     Optional ByRef ErrorMessage As String = "") As String Implements ILegacyQdvGantt.GetGanttItemIdentifierAtPosition
        Try
            Return GetGanttItemIdentifierAtPosition(RowPosition)
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetGanttItemIdentifierAtPosition", ErrorMessage)
            ErrorNumber = uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetGanttItemIdentifierAtPosition", ErrorMessage)
            ErrorNumber = -1
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Returns Nothing both after an error and when the diagram has no selection collection;
    ''' ErrorNumber, cleared first, tells the two apart.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.GetSelectedGanttItems instead.")>
    Public Function GetSelectedGanttItems(Optional ByRef ErrorNumber As Integer = 0,
                                          Optional ByRef ErrorMessage As String = "") As List(Of GanttItemInfo) Implements ILegacyQdvGantt.GetSelectedGanttItems
        ErrorNumber = 0
        ErrorMessage = ""
        Try
            ' get tasks : 
            Return ConvertToLegacyApi(GetSelectedGanttItems())
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetSelectedGanttItems", ErrorMessage)
            ErrorNumber = uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetSelectedGanttItems", ErrorMessage)
            ErrorNumber = -1
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Returns 0 when the call did not throw, which includes a declined confirmation. Otherwise it
    ''' returns the Id of an IxdazaApiException, or -1 for any other exception.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.RemoveGanttItem instead.")>
    Public Function RemoveGanttItem(ShowConfirmationMessage As Boolean,
                                    UniqueIdentifier As String,
                                    Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvGantt.RemoveGanttItem
        Try
            RemoveGanttItem(ShowConfirmationMessage, UniqueIdentifier)
            Return 0
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveGanttItem", ErrorMessage)
            Return uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveGanttItem", ErrorMessage)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Always asks for confirmation before removing.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.RemoveGanttItem instead.")>
    Public Function RemoveGanttItem(UniqueIdentifier As String,
                                    Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvGantt.RemoveGanttItem
        Return RemoveGanttItem(True, UniqueIdentifier, ErrorMessage)
    End Function


    ''' <summary>
    ''' Explicit values 0 to 2. The legacy WriteGanttAssignationToWBS converts a value to
    ''' GanttTaskAssignationPropagationMode with Converter.ConvertEnumByName before calling the
    ''' interface method.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.GanttTaskAssignationPropagationMode instead.")>
    Public Enum PropagationMode
        BranchOnly = 0
        BranchAndSubBranches = 1
        BranchAndSubBranchesAndMinutes = 2
    End Enum

    ''' <summary>
    ''' Wraps the hex index in a LightweightTask, since the interface method reads only HexID, and
    ''' converts the legacy propagation enum. Returns 0 on success, or the exception Id or -1 on
    ''' error.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.WriteGanttAssignationToWbs instead.")>
    Public Function WriteGanttAssignationToWBS(UniqueIDToGanttTask As String,
                                               WBSHexTaskIndex As String,
                                               Propagation As PropagationMode,
                                               Optional AdaptParentInWBS As Boolean = True,
                                               Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvGantt.WriteGanttAssignationToWBS

        Try
            WriteGanttAssignationToWbs(UniqueIDToGanttTask, New LightweightTask(WBSHexTaskIndex),
                                       Converter.ConvertEnumByName(Of Ixdaza.UserApi.GanttTaskAssignationPropagationMode) _
                          (Propagation), AdaptParentInWBS)
            Return 0
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteGanttAssignationToWBS", ErrorMessage)
            Return uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteGanttAssignationToWBS", ErrorMessage)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' The legacy item converts to the interface type directly because GanttItemInfo implements it.
    ''' Returns "" after an error.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGantt.WriteItemToGanttDiagram instead.")>
    Public Function WriteItemToGanttDiagram(Item As GanttItemInfo,
                                            Optional UniqueIdentifierToExistingItem As String = "",
                                            Optional ByRef ErrorNumber As Integer = 0,
                                            Optional ByRef ErrorMessage As String = "") As String Implements ILegacyQdvGantt.WriteItemToGanttDiagram
        Try
            Return WriteItemToGanttDiagram(CType(Item, Ixdaza.UserApi.IGanttItemInfo), UniqueIdentifierToExistingItem)
        Catch uex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = uex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteItemToGanttDiagram", ErrorMessage)
            ErrorNumber = uex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteItemToGanttDiagram", ErrorMessage)
            ErrorNumber = -1
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Minimal ITask carrying only a hex identifier, built by the legacy
    ''' WriteGanttAssignationToWBS. Every other member throws NotImplementedException, so an
    ''' instance may only be passed where nothing but HexID is read.
    ''' </summary>
    Private Class LightweightTask
        Implements Ixdaza.UserApi.ITask

        Private _HexID As String
        Public ReadOnly Property HexID As String Implements Ixdaza.UserApi.ITask.HexID
            Get
                Return _HexID
            End Get
        End Property

        Public ReadOnly Property WbsVariables As Ixdaza.UserApi.IWbsVariables Implements Ixdaza.UserApi.ITask.WbsVariables
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public ReadOnly Property DepthLevel As Integer Implements Ixdaza.UserApi.ITask.DepthLevel
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public ReadOnly Property Kind As Ixdaza.UserApi.TaskKind Implements Ixdaza.UserApi.ITask.Kind
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public ReadOnly Property Minute As Ixdaza.UserApi.IMinute Implements Ixdaza.UserApi.ITask.Minute
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public ReadOnly Property ParentTask As Ixdaza.UserApi.ITask Implements Ixdaza.UserApi.ITask.ParentTask
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public ReadOnly Property SubTasks As System.Collections.Generic.IList(Of Ixdaza.UserApi.ITask) _
            Implements Ixdaza.UserApi.ITask.SubTasks
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public ReadOnly Property Wbs As Ixdaza.UserApi.IWbs Implements Ixdaza.UserApi.ITask.Wbs
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public ReadOnly Property Guid As String Implements Ixdaza.UserApi.ITask.Guid
            Get
                Throw New NotImplementedException
            End Get
        End Property


        Public Sub New(hexId As String)
            _HexID = hexId
        End Sub

        Public Sub DeleteTask(Optional ByVal AllowMoveDataUp As Boolean = False,
                    Optional ByVal AutoRenumbering As Boolean = True) Implements Ixdaza.UserApi.ITask.DeleteTask
            Throw New NotImplementedException
        End Sub

        Public Sub SetFieldsValuesToDb(ColumnNamesWithValues As System.Collections.Generic.Dictionary(Of String, Object)) _
            Implements Ixdaza.UserApi.ITask.SetFieldsValuesToDb
            Throw New NotImplementedException
        End Sub

        Public Sub SetFieldValue(ColumnName As String, NewValue As Object,
                                 Optional WriteWhereForBranches As Ixdaza.UserApi.PositionInWbsBranch = Ixdaza.UserApi.PositionInWbsBranch.CurrentTaskOnly) _
            Implements Ixdaza.UserApi.ITask.SetFieldValue
            Throw New NotImplementedException
        End Sub

        Public Function CreateNewSubTask() As Ixdaza.UserApi.ITask Implements Ixdaza.UserApi.ITask.CreateNewSubTask
            Throw New NotImplementedException
        End Function

        Public Function GetFieldsValuesFromDb(ColumnIDs As System.Collections.Generic.List(Of String)) _
            As System.Collections.Generic.Dictionary(Of String, Object) Implements Ixdaza.UserApi.ITask.GetFieldsValuesFromDb
            Throw New NotImplementedException
        End Function

        Public Function GetFieldValue(ColumnName As String, ReadWhereForBranches As Ixdaza.UserApi.PositionInWbsBranch) _
            As Object Implements Ixdaza.UserApi.ITask.GetFieldValue
            Throw New NotImplementedException
        End Function

        Public Function GetBlob(columnName As String) As Byte() Implements Ixdaza.UserApi.ITask.GetBlob
            Throw New NotImplementedException
        End Function

        Public Sub StoreBlob(columnName As String, blob() As Byte) Implements Ixdaza.UserApi.ITask.StoreBlob
            Throw New NotImplementedException
        End Sub

        Public Function GetCommentRows() As Ixdaza.UserApi.ITaskCommentRows Implements Ixdaza.UserApi.ITask.GetCommentRows
            Throw New NotImplementedException
        End Function

        Public Sub SetCommentRows(rows As Ixdaza.UserApi.ITaskCommentRows) Implements Ixdaza.UserApi.ITask.SetCommentRows
            Throw New NotImplementedException
        End Sub
    End Class


    ''' <summary>
    ''' Plain data holder exchanged through the API, serving both as the legacy item type and as the
    ''' IGanttItemInfo implementation. Most values are plain fields. DurationMode uses an
    ''' auto-property behind the interface, while DurationType and TaskRelations are kept in the
    ''' legacy types and converted on each interface access.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGanttItemInfo instead.")>
    Public Class GanttItemInfo
        Implements Ixdaza.UserApi.IGanttItemInfo

        Private _UniqueIdentifier As String = ""
        Private _DescriptionText As String = ""
        ''' <summary>
        ''' Evaluated when each instance is created, so a new item starts now and ends one day later
        ''' unless the caller sets dates.
        ''' </summary>
        Private _StartDate As Date = Date.Now
        Private _EndDate As Date = Date.Now.AddDays(1)
        Private _DurationInDays As Double = 0
        Private _RowPosition As Integer = 0
        Private _IsAGroup As Boolean = False
        Private _IdentifierOfParent As String = ""
        Private _ASAP As Boolean = False
        Private _IsMilestone As Boolean = False
        ''' <summary>
        ''' 0 means "not set": the writers store a position only when it is positive.
        ''' </summary>
        Private _RowOrderForWBSOrientedDiagram As Double = 0
        ''' <summary>
        ''' Defaults to the first member, IsFullWorkingDays.
        ''' </summary>
        Private _DurationType As TaskDurationType
        Private _Owner As String = ""
        ''' <summary>
        ''' Child keys in insertion order, kept unique by AddHammockChildTask.
        ''' </summary>
        Private _HammockChildTasks As List(Of String) = New List(Of String)

        'to force a param in constructor
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Parent and row position have no setters, so this Friend constructor is the only way to
        ''' give them values. The readers pass the diagram item's parent key and row index.
        ''' </summary>
        Friend Sub New(parentIdentifier As String, rowPosition As Integer)
            _IdentifierOfParent = parentIdentifier
            _RowPosition = rowPosition
        End Sub

        Public Property RowOrderForWbsOrientedDiagram As Double Implements Ixdaza.UserApi.IGanttItemInfo.RowOrderForWbsOrientedDiagram
            Get
                Return _RowOrderForWBSOrientedDiagram
            End Get
            Set(ByVal Value As Double)
                _RowOrderForWBSOrientedDiagram = Value
            End Set
        End Property

        Public Property UniqueIdentifier As String Implements Ixdaza.UserApi.IGanttItemInfo.UniqueIdentifier
            Get
                Return _UniqueIdentifier
            End Get
            Set(ByVal Value As String)
                _UniqueIdentifier = Value
            End Set
        End Property

        Public Property DescriptionText As String Implements Ixdaza.UserApi.IGanttItemInfo.DescriptionText
            Get
                Return _DescriptionText
            End Get
            Set(ByVal Value As String)
                _DescriptionText = Value
            End Set
        End Property

        Public Property StartDate As Date Implements Ixdaza.UserApi.IGanttItemInfo.StartDate
            Get
                Return _StartDate
            End Get
            Set(ByVal Value As Date)
                _StartDate = Value
            End Set
        End Property

        Public Property EndDate As Date Implements Ixdaza.UserApi.IGanttItemInfo.EndDate
            Get
                Return _EndDate
            End Get
            Set(ByVal Value As Date)
                _EndDate = Value
            End Set
        End Property

        Public Property DurationInDays As Double Implements Ixdaza.UserApi.IGanttItemInfo.DurationInDays
            Get
                Return _DurationInDays
            End Get
            Set(ByVal Value As Double)
                _DurationInDays = Value
            End Set
        End Property

        Public Property ASAP As Boolean Implements Ixdaza.UserApi.IGanttItemInfo.ASAP
            Get
                Return _ASAP
            End Get
            Set(ByVal Value As Boolean)
                _ASAP = Value
            End Set
        End Property

        Public Property IsMilestone As Boolean Implements Ixdaza.UserApi.IGanttItemInfo.IsMilestone
            Get
                Return _IsMilestone
            End Get
            Set(ByVal Value As Boolean)
                _IsMilestone = Value
            End Set
        End Property

        ''' <summary>
        ''' Informational only; the writers never read it.
        ''' </summary>
        Public ReadOnly Property RowPosition As Integer Implements Ixdaza.UserApi.IGanttItemInfo.RowPosition
            Get
                Return _RowPosition
            End Get
        End Property

        Public Property IsGroup As Boolean Implements Ixdaza.UserApi.IGanttItemInfo.IsGroup
            Get
                Return _IsAGroup
            End Get
            Set(ByVal Value As Boolean)
                _IsAGroup = Value
            End Set
        End Property

        ''' <summary>
        ''' Copied to the diagram item's ParentItemKey on both create and update.
        ''' </summary>
        Public ReadOnly Property ParentIdentifier As String Implements Ixdaza.UserApi.IGanttItemInfo.ParentIdentifier
            Get
                Return _IdentifierOfParent
            End Get
        End Property

        ''' <summary>
        ''' Reading has a side effect: if DurationMode is anything but IsHammock, the stored
        ''' children are cleared first. Switching an item from IsHammock to IsStatic and then
        ''' reading this property therefore loses its child list.
        ''' </summary>
        Private ReadOnly Property HammockChildTasks As IEnumerable(Of String) Implements Ixdaza.UserApi.IGanttItemInfo.HammockChildTasks
            Get
                If DirectCast(Me, Ixdaza.UserApi.IGanttItemInfo).DurationMode <> Ixdaza.UserApi.GanttTaskDurationMode.IsHammock AndAlso _HammockChildTasks.Count > 0 Then _HammockChildTasks.Clear()
                Return _HammockChildTasks
            End Get
        End Property

        ''' <summary>
        ''' Only IsFixedDuration survives the mapping in either direction. IsHammock, IsFixedUnits
        ''' and IsFixedWork read as IsStatic here, and setting IsStatic through this property
        ''' replaces them in the interface value.
        ''' </summary>
        <Obsolete("Use Qdv.UserApi.IGanttItemInfo.DurationMode instead.")>
        Public Property DurationMode As TaskDurationMode
            Get
                Return ConvertToLegacyApi(DirectCast(Me, Ixdaza.UserApi.IGanttItemInfo).DurationMode)
            End Get
            Set(value As TaskDurationMode)
                DirectCast(Me, Ixdaza.UserApi.IGanttItemInfo).DurationMode = ConvertFromLegacyApi(value)
            End Set
        End Property

        ''' <summary>
        ''' Interface storage for DurationMode; the legacy DurationMode property converts into and
        ''' out of it.
        ''' </summary>
        Private Property DurationMode2 As Ixdaza.UserApi.GanttTaskDurationMode Implements Ixdaza.UserApi.IGanttItemInfo.DurationMode

        ''' <summary>
        ''' Storage for both APIs; the interface DurationType converts to and from this value by
        ''' member name.
        ''' </summary>
        <Obsolete("Use Qdv.UserApi.IGanttItemInfo.DurationType instead.")>
        Public Property DurationType As TaskDurationType
            Get
                Return _DurationType
            End Get
            Set(value As TaskDurationType)
                _DurationType = value
            End Set
        End Property

        Private Property DurationType2 As Ixdaza.UserApi.GanttTaskDurationType Implements Ixdaza.UserApi.IGanttItemInfo.DurationType
            Get
                Return Converter.ConvertEnumByName(Of Ixdaza.UserApi.GanttTaskDurationType)(DurationType)
            End Get
            Set(value As Ixdaza.UserApi.GanttTaskDurationType)
                DurationType = Converter.ConvertEnumByName(Of TaskDurationType)(value)
            End Set
        End Property

        ''' <summary>
        ''' Starts as Nothing. The interface setter replaces the whole list and AddTaskRelation
        ''' appends to it, so it must hold a list before AddTaskRelation is called.
        ''' </summary>
        <Obsolete("Use Qdv.UserApi.IGanttItemInfo.TaskRelations instead.")>
        Public Property TaskRelations As List(Of TaskRelation)

        ''' <summary>
        ''' The getter builds a new list on each call, so adding to the returned list does not
        ''' change the stored relations; only assigning a list through the setter does. On the way
        ''' in, entries that are not this class's TaskRelation become Nothing.
        ''' </summary>
        Private Property TaskRelations2 As List(Of Ixdaza.UserApi.IGanttTaskRelation) Implements Ixdaza.UserApi.IGanttItemInfo.TaskRelations
            Get
                Return ConvertFromLegacyApi(TaskRelations)
            End Get
            Set(value As List(Of Ixdaza.UserApi.IGanttTaskRelation))
                TaskRelations = ConvertToLegacyApi(value)
            End Set
        End Property

        ''' <summary>
        ''' The Owner property is the identifier of a task's owner.
        ''' The owner login name always end with a \
        ''' </summary>
        ''' <value>The owner's identifier</value>
        ''' <returns>The owner's login name</returns>
        Public Property Owner As String Implements Ixdaza.UserApi.IGanttItemInfo.Owner
            Get
                Return _Owner
            End Get
            Set(ByVal Value As String)
                ' The setter trims the value and appends "\" when it is missing, so " team " is
                ' stored as "team\". Blank input stores "".
                If Value.Trim = "" Then
                    _Owner = ""
                Else
                    If Value.Trim.EndsWith("\") Then
                        _Owner = Value.Trim
                    Else
                        _Owner = Value.Trim & "\"
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same as the four-argument overload with a delay of 0 days.
        ''' </summary>
        Private Function AddTaskRelation(relatedTaskID As String, relationType As Ixdaza.UserApi.GanttTaskRelationType, relationMode As Ixdaza.UserApi.GanttTaskRelationMode) As Ixdaza.UserApi.IGanttTaskRelation Implements Ixdaza.UserApi.IGanttItemInfo.AddTaskRelation
            Return AddTaskRelation(relatedTaskID, relationType, relationMode, 0)
        End Function

        ''' <summary>
        ''' Relation type and mode are converted by member name into the legacy enums before the
        ''' relation is appended to TaskRelations.
        ''' </summary>
        Private Function AddTaskRelation(relatedTaskID As String, relationType As Ixdaza.UserApi.GanttTaskRelationType, relationMode As Ixdaza.UserApi.GanttTaskRelationMode, delayDays As Double) As Ixdaza.UserApi.IGanttTaskRelation Implements Ixdaza.UserApi.IGanttItemInfo.AddTaskRelation
            Dim result As New TaskRelation()
            result.RelatedTaskID = relatedTaskID
            result.RelationType = Converter.ConvertEnumByName(Of RelationType)(relationType)
            result.RelationMode = Converter.ConvertEnumByName(Of RelationMode)(relationMode)
            result.DelayDays = delayDays
            Me.TaskRelations.Add(result)

            Return result
        End Function

        ''' <summary>
        ''' Rules: the item must already be a hammock, a Nothing key is ignored, the item's own
        ''' identifier is rejected, and a key already present is not added again.
        ''' </summary>
        Private Sub AddHammockChildTask(childTaskID As String) Implements Ixdaza.UserApi.IGanttItemInfo.AddHammockChildTask

            If DirectCast(Me, Ixdaza.UserApi.IGanttItemInfo).DurationMode <> Ixdaza.UserApi.GanttTaskDurationMode.IsHammock Then
                Throw New InvalidOperationException("A child hammock task couldn't be added because this task is not a hammock task.")
            End If

            If childTaskID Is Nothing Then Return

            If childTaskID = Me.UniqueIdentifier Then
                Throw New ArgumentException("childTaskID", "The child task equals to the identifier of this hammock task. A hammock task cannot have itself as a child.")
            End If

            If Not _HammockChildTasks.Contains(childTaskID) Then _HammockChildTasks.Add(childTaskID)

        End Sub

        Public Sub RemoveAllHammockChildTasks() Implements Ixdaza.UserApi.IGanttItemInfo.RemoveAllHammockChildTasks

            _HammockChildTasks.Clear()

        End Sub

        ''' <summary>
        ''' Used by the TaskRelations setter; keeps list length and order.
        ''' </summary>
        Private Shared Function ConvertToLegacyApi(sourceData As List(Of Ixdaza.UserApi.IGanttTaskRelation)) As List(Of TaskRelation)
            If sourceData Is Nothing Then
                Return Nothing
            End If
            Dim result As New List(Of TaskRelation)
            For Each sourceItem In sourceData
                Dim item = TryCast(sourceItem, TaskRelation)
                result.Add(item) 'can be null
            Next

            Return result

        End Function

        ''' <summary>
        ''' Used by the TaskRelations getter; each call returns a new list with the stored elements
        ''' in the same order.
        ''' </summary>
        Private Shared Function ConvertFromLegacyApi(sourceData As List(Of TaskRelation)) As List(Of Ixdaza.UserApi.IGanttTaskRelation)
            If sourceData Is Nothing Then
                Return Nothing
            End If
            Dim result As New List(Of Ixdaza.UserApi.IGanttTaskRelation)
            For Each sourceItem In sourceData
                result.Add(sourceItem)
            Next

            Return result

        End Function

        ''' <summary>
        ''' Only IsFixedDuration has a legacy counterpart; every other interface mode becomes
        ''' IsStatic.
        ''' </summary>
        Private Shared Function ConvertToLegacyApi(sourceData As Ixdaza.UserApi.GanttTaskDurationMode) As TaskDurationMode

            Select Case sourceData
                Case Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration
                    Return TaskDurationMode.IsFixedDuration
                Case Else
                    Return TaskDurationMode.IsStatic
            End Select

        End Function

        Private Shared Function ConvertFromLegacyApi(sourceData As TaskDurationMode) As Ixdaza.UserApi.GanttTaskDurationMode

            Select Case sourceData
                Case TaskDurationMode.IsFixedDuration
                    Return Ixdaza.UserApi.GanttTaskDurationMode.IsFixedDuration
                Case Else
                    Return Ixdaza.UserApi.GanttTaskDurationMode.IsStatic
            End Select

        End Function

    End Class


    ''' <summary>
    ''' Numbered implicitly from 0. Only these two modes exist in the legacy API, which is why the
    ''' item converters collapse the other interface modes to IsStatic.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.GanttTaskDurationMode instead.")>
    Public Enum TaskDurationMode
        IsStatic
        IsFixedDuration
    End Enum

    <Obsolete("Use Qdv.UserApi.GanttTaskDurationType instead.")>
    Public Enum TaskDurationType
        IsFullWorkingDays
        IsWorkingHours
    End Enum

    <Obsolete("Use Qdv.UserApi.GanttTaskRelationType instead.")>
    Public Enum RelationType
        EndStart
        StartEnd
        EndEnd
        StartStart
    End Enum

    ''' <summary>
    ''' Hard is 0 and Soft is 1 here, the reverse of the diagram's TaskRelationMode values, where 0
    ''' reads as Soft. The mapping code therefore converts with Select Case or by member name, not
    ''' by number.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.GanttTaskRelationMode instead.")>
    Public Enum RelationMode
        Hard
        Soft
    End Enum


End Class
