' Represents one row of an estimate's work breakdown structure, identified by a 24-character hex
' index, and routes its reads and writes to one of three back ends: the underlying QDAPI estimate
' through TaskInfo objects with field masks, the WBS spreadsheet workbook held in WbsSheets, or
' direct SQL against the BoQ and DataBoQFreeCols tables. Tree state such as parent, subtasks, kind
' and depth is kept in memory and worked out lazily, while the Wbs object supplies the version,
' the column mappings and a shared minute cache. Several reads switch the estimate's
' ProgressStatement to the WBS version and restore it in Finally blocks. Failures are recorded in
' the global error message and rethrown as QdvApiException.
Imports Ixdaza.CommonApi.BlobManagement
Imports Ixdaza.UserApi
Imports LorsaTro.Data

Partial Friend Class Task
    Implements ITask

    ''' <summary>
    ''' Estimate engine used for TaskInfo reads and writes, SQL commands, deletion and free-column
    ''' access. Several methods here change its ProgressStatement temporarily, so anything reading
    ''' it during those calls sees the WBS version.
    ''' </summary>
    Protected ReadOnly underlyingEstimate As QDAPI.Estimate
    ''' <summary>
    ''' Handed to each Minute this task creates; SetFieldValue increments its _CounterFieldsChanged
    ''' after every write that completes.
    ''' </summary>
    Protected ReadOnly apiEstimate As QDVEstimate

    ''' <summary>
    ''' Source of the WBS workbook and the condensed sheet; SetFieldValue and GetFieldValue throw at
    ''' once when its _WBSWorkbook is Nothing.
    ''' </summary>
    Private ReadOnly wbsSheets As WbsSheets

    ''' <summary>
    ''' -1 means the depth has not been computed yet; once computed it is cached for the life of the
    ''' object.
    ''' </summary>
    Private _DepthLevel As Int32 = -1
    Public Overridable ReadOnly Property DepthLevel As Integer Implements ITask.DepthLevel
        Get
            ' Depth is the number of leading three-character groups of the hex index before the
            ' first "000" group. Appending "000" gives the scan a terminating group to look at.
            If _DepthLevel = -1 Then
                Dim colPart As Integer = 0
                Dim MyHexID As String = HexID & "000"
                Dim i As Integer = 1
                Dim Found As Boolean = False
                colPart = 8
                ' i takes the values 1, 4, 7, ..., 22, which are the eight triples of the
                ' 24-character index; the appended "000" at position 25 is never reached.
                While i <= 22
                    If Mid(MyHexID, i, 3) = "000" Then
                        ' Example: "001002000..." gives "001" at i = 1, "002" at i = 4, "000" at i
                        ' = 7, so the depth is (7 - 1) / 3 = 2. Since i - 1 is a multiple of 3,
                        ' the division is exact.
                        colPart = (i - 1) / 3
                        Found = True
                        Exit While
                    End If
                    i = i + 3
                End While
                ' When none of the eight triples is "000" the getter returns 0 without caching it,
                ' so the scan runs again on every read.
                If Found = False Then
                    'something wrong occured !
                    Return 0
                End If
                _DepthLevel = colPart
            End If
            Return _DepthLevel
        End Get
    End Property

    Private ReadOnly _HexID As String
    ''' <summary>
    ''' Set only in the constructor, so it keeps the length check made there.
    ''' </summary>
    Public Overridable ReadOnly Property HexID As String Implements ITask.HexID
        Get
            Return _HexID
        End Get
    End Property

    ''' <summary>
    ''' Starts as Branch so that the first read of Kind runs the classification. Root and Deleted
    ''' are terminal states. Minute and Branch are worked out again on every read, because subtasks
    ''' can change.
    ''' </summary>
    Private _Kind As TaskKind = TaskKind.Branch
    Public Overridable ReadOnly Property Kind As TaskKind Implements ITask.Kind
        Get
            ' Precedence: the exact root index wins first. Then a parent that is a minute makes
            ' this task a minute whatever its children are; evaluating the parent's Kind walks up
            ' the chain recursively. Next, a task without subtasks is a minute. Anything else is a
            ' branch.
            Select Case _Kind
                Case TaskKind.Minute, TaskKind.Branch
                    ' Update the task kind
                    If _HexID = "001000000000000000000000" Then
                        ' The root index is "001" followed by 21 zeros, so its DepthLevel is 1.
                        _Kind = TaskKind.Root
                    ElseIf _ParentTask IsNot Nothing AndAlso _ParentTask.Kind = TaskKind.Minute Then
                        ' If a task is under the minute-task, then it is also a minute-task.
                        _Kind = TaskKind.Minute
                    ElseIf SubTasks Is Nothing OrElse SubTasks.Count = 0 Then
                        ' SubTasks builds an empty list on first access, so in this class the
                        ' Count test is the check that decides; the Nothing test matters only for
                        ' an override that returns Nothing.
                        _Kind = TaskKind.Minute
                    Else
                        _Kind = TaskKind.Branch
                    End If
                ' Root and Deleted are left unchanged, so once DeleteTask has set Deleted the task
                ' stays Deleted even if the tree changes later.
                Case TaskKind.Root
                Case TaskKind.Deleted
            End Select
            Return _Kind
        End Get
    End Property

    Private _Minute As Minute = Nothing
    Public Overridable ReadOnly Property Minute As IMinute Implements ITask.Minute
        Get
            ' 只有工料项的Minute才不为空
            ' Minute only exist for the minute tasks.
            Select Case Kind
                Case TaskKind.Minute
                    ' Built once and reused while the task stays a minute, with both estimate
                    ' handles so it works on the same estimate as this task.
                    If _Minute Is Nothing Then _Minute = New Minute(Me, underlyingEstimate, apiEstimate)
                Case Else
                    ' The cached instance is dropped when the task is not a minute, so a later
                    ' return to Minute builds a fresh Minute with empty caches.
                    _Minute = Nothing
            End Select
            Return _Minute
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the task is built without a parent; DeleteTask dereferences it to detach this
    ''' task from the parent's SubTasks.
    ''' </summary>
    Private ReadOnly _ParentTask As ITask
    Public Overridable ReadOnly Property ParentTask As ITask Implements ITask.ParentTask
        Get
            Return _ParentTask
        End Get
    End Property

    Private _SubTasks As IList(Of ITask) = Nothing

    Public Overridable ReadOnly Property SubTasks As IList(Of ITask) Implements ITask.SubTasks
        Get
            ' Never returns Nothing, so Kind and callers can read Count directly. Within this
            ' class the list only loses entries, in DeleteTask.
            If _SubTasks Is Nothing Then _SubTasks = New List(Of ITask)
            Return _SubTasks
        End Get
    End Property

    Private ReadOnly _Wbs As Wbs
    Public ReadOnly Property Wbs As IWbs Implements ITask.Wbs
        Get
            Return _Wbs
        End Get
    End Property

    Friend Property MinutesRawDataCache As Dictionary(Of String, DataTable)
        Get
            ' Stored on the Wbs rather than on the task, so every task of the same Wbs reads and
            ' replaces one shared dictionary.
            Return _Wbs.MinutesRawDataCache
        End Get
        Set(value As Dictionary(Of String, DataTable))
            _Wbs.MinutesRawDataCache = value
        End Set
    End Property


    Private _WbsVariables As IWbsVariables = Nothing
    Public ReadOnly Property WbsVariables As IWbsVariables Implements ITask.WbsVariables
        Get
            If _WbsVariables Is Nothing Then
                ' Built on first access, bound to this task and the underlying estimate, and then
                ' reused.
                _WbsVariables = New WbsVariables(Me, underlyingEstimate)
            End If
            Return _WbsVariables
        End Get
    End Property


    Private _Guid As String = Nothing
    Public ReadOnly Property Guid As String Implements ITask.Guid
        Get
            ' Read through GetFieldsValuesFromDb with only the WBS_Guid flag, which runs under the
            ' WBS version. If no value comes back, _Guid stays Nothing and the next access queries
            ' again.
            If _Guid Is Nothing Then
                ' Read the Guid cell in the DB
                Dim FieldsToGet As New List(Of String)({"WBS_Guid"})
                Dim dicoFieldValues As Dictionary(Of String, Object) = GetFieldsValuesFromDb(FieldsToGet)

                ' Get the Guid
                Dim GuidObject As Object = Nothing
                If dicoFieldValues.TryGetValue("WBS_Guid", GuidObject) AndAlso GuidObject IsNot Nothing Then
                    ' ReSharper disable once AssignNullToNotNullAttribute
                    ' Better leave the check as-is, rather than putting the attribute on DicoFieldValues (which we also create, not just read)
                    _Guid = GuidObject.ToString
                End If
            End If
            Return _Guid
        End Get
    End Property
    ''' <summary>
    ''' Only stores references; nothing is read from the estimate until a property or method needs
    ''' it.
    ''' </summary>
    Public Sub New(wbs As Wbs, ByVal hexId As String, ByVal parentTask As ITask, ByVal underlyingEstimate As  _
        QDAPI.Estimate, apiEstimate As QDVEstimate, wbsSheets As WbsSheets)
        ' Only the length is checked, not the characters. A wrong length raises ArgumentException
        ' with QdvExceptionID in its Data; a Nothing hexId fails on .Length before that.
        If hexId.Length <> 24 Then
            Dim argumentError As New ArgumentException(My.Resources.IDMustBe24Chars)
            argumentError.Data.Add("QdvExceptionID", ErrorIDs.InvalidTaskHexCode)
            Throw argumentError
        End If
        _Wbs = wbs
        _HexID = hexId
        _ParentTask = parentTask
        Me.underlyingEstimate = underlyingEstimate
        Me.apiEstimate = apiEstimate
        Me.wbsSheets = wbsSheets
    End Sub

    ' 这里有个现实的验证，所给的这一行可能已经不在wbs中了
    ' 所以无法再做同样的操作了。
    Private Sub ValidateTask()
        ' Only a task that DeleteTask has marked Deleted is rejected here; a row that is missing
        ' from the estimate for some other reason is not detected.
        If Kind = TaskKind.Deleted Then
            Throw New InvalidOperationException("The task is invalid (probably deleted).")
        End If
    End Sub

    Friend Sub ClearMinuteDataCache()
        ' Works only on the cached Minute. If Minute was never read, or the task is a branch,
        ' there is nothing to clear.
        If _Minute IsNot Nothing Then _Minute.ClearFullDataCache()
    End Sub

    Public Overridable Sub DeleteTask(Optional AllowMoveDataUp As Boolean = False, Optional AutoRenumbering As Boolean = True) _
        Implements ITask.DeleteTask
        ' The version check comes first, then ValidateTask stops a second delete through the same
        ' object.
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Wbs.Version)
        ValidateTask()

        Dim ErrMessage As String

        Try
            ' The estimate row is deleted before any in-memory change. After that Kind becomes
            ' Deleted, the task leaves its parent's SubTasks and the Wbs is notified. An exception
            ' at any of these steps is wrapped as BoQError.
            underlyingEstimate.DeleteTask(HexID, AllowMoveDataUp, True, AutoRenumbering)
            _Kind = TaskKind.Deleted
            ParentTask.SubTasks.Remove(Me)
            _Wbs.OnTaskDeleted(Me)
        Catch ex As Exception
            ErrMessage = "Failed to delete task: " & ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("DeleteTask", ErrMessage)
            Throw New QdvApiException(ErrMessage, ErrorIDs.BoQError, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Write directly information into the WBS
    ''' </summary>
    ''' <param name="ColumnNamesWithValues"></param>
    Public Overridable Sub SetFieldsValuesToDb(ColumnNamesWithValues As Dictionary(Of String, Object)) Implements _
        ITask.SetFieldsValuesToDb
        ' Gathers the known mnemonics into one TaskInfo and one TaskMask and writes them with a
        ' single WriteTaskInfo call at the end. Free columns are written one by one as they are
        ' met.
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Wbs.Version)

        Try
            ' A fresh TaskInfo per call; only the fields whose mask flag is set below are part of
            ' the write.
            Dim MyTaskInfo As New QDAPI.Estimate.TaskInfo()
            Dim MyTaskMask As New QDAPI.Estimate.TaskMask()
            Dim AtLeastOneWritten As Boolean = False
            ' Write each value
            For Each kvp As KeyValuePair(Of String, Object) In ColumnNamesWithValues
                ' Keys are compared in lower case, so "WBS_UNIT" and "wbs_unit" both select the
                ' unit branch.
                Dim ColumnName As String = kvp.Key.ToLower
                If ColumnName = "WBS_Item".ToLower Then
                    ' Write Item
                    MyTaskInfo.Label = CStr(kvp.Value)
                    MyTaskMask.Label = True
                    AtLeastOneWritten = True
                ElseIf ColumnName = "WBS_Description".ToLower Then
                    ' Write Description
                    WriteDecriptionFieldToWBS(kvp.Value, MyTaskInfo, MyTaskMask)
                    AtLeastOneWritten = True
                ElseIf ColumnName = "WBS_Unit".ToLower Then
                    ' Write Unit
                    MyTaskInfo.Unit = CStr(kvp.Value)
                    MyTaskMask.Unit = True
                    AtLeastOneWritten = True
                ElseIf ColumnName = "WBS_ByTotal".ToLower Then
                    ' Write ByTotal
                    MyTaskInfo.ByTotal = CBool(kvp.Value)
                    MyTaskMask.ByTotal = True
                    AtLeastOneWritten = True
                ElseIf ColumnName = "WBS_Quantity".ToLower Then
                    ' Write Quantity
                    MyTaskInfo.Quantity = CDec(kvp.Value)
                    MyTaskMask.Quantity = True
                    AtLeastOneWritten = True
                ElseIf ColumnName = "WBS_MarketCoeff1".ToLower Then
                    ' Modifier coefficient 1
                    MyTaskInfo.CoCValue00 = CDec(kvp.Value)
                    ' All five market coefficients share the single CoCValues mask flag; each key
                    ' fills its own CoCValue slot, from 00 for coefficient 1 to 04 for coefficient
                    ' 5.
                    MyTaskMask.CoCValues = True
                    AtLeastOneWritten = True

                ElseIf ColumnName = "WBS_MarketCoeff2".ToLower Then
                    ' Modifier coefficient 2
                    MyTaskInfo.CoCValue01 = CDec(kvp.Value)
                    MyTaskMask.CoCValues = True
                    AtLeastOneWritten = True

                ElseIf ColumnName = "WBS_MarketCoeff3".ToLower Then
                    ' Modifier coefficient 3
                    MyTaskInfo.CoCValue02 = CDec(kvp.Value)
                    MyTaskMask.CoCValues = True
                    AtLeastOneWritten = True

                ElseIf ColumnName = "WBS_MarketCoeff4".ToLower Then
                    ' Modifier coefficient 4
                    MyTaskInfo.CoCValue03 = CDec(kvp.Value)
                    MyTaskMask.CoCValues = True
                    AtLeastOneWritten = True

                ElseIf ColumnName = "WBS_MarketCoeff5".ToLower Then
                    ' Modifier coefficient 5
                    MyTaskInfo.CoCValue04 = CDec(kvp.Value)
                    MyTaskMask.CoCValues = True
                    AtLeastOneWritten = True
                ElseIf Left(kvp.Key.ToUpper & Space(20), Len("DESCRIPTION_")) = "DESCRIPTION_" Then
                    WriteDecriptionFieldToWBS(kvp.Value, MyTaskInfo, MyTaskMask)
                    AtLeastOneWritten = True
                ElseIf Left(kvp.Key.ToUpper & Space(20), Len("UNIT_")) = "UNIT_" Then
                    MyTaskInfo.Unit = CStr(kvp.Value)
                    MyTaskMask.Unit = True
                    AtLeastOneWritten = True

                Else
                    ' Any other key has to be a free WBS column. Its value is converted to a
                    ' string and written at once, not batched with the TaskInfo.
                    If underlyingEstimate.IsFreeWbsColumn(kvp.Key) Then
                        underlyingEstimate.WriteFreeColumnValue(HexID, kvp.Key, CStr(kvp.Value))
                    Else
                        ' An unknown mnemonic sets the global error message and stops the loop
                        ' without throwing. Keys handled before it are still written below, later
                        ' keys are ignored, and the caller gets no exception.
                        Dim ErrMessage As String = "Mnemonic " & kvp.Key &
                            " doesn't match a valid column which can be written with the function in this estimate!"
                        Dim QdvErrorId As Int32 = ErrorIDs.InvalidMnemonicInWbs
                        ErrorHandling.SetGlobalErrorMessageIfEmpty("SetFieldsValuesToDb", ErrMessage)
                        Exit For
                    End If
                End If
            Next

            ' Write everything in one go
            If AtLeastOneWritten Then
                ' The mask and UseTaskMask pairing is the pattern every TaskInfo call in this
                ' class uses to name the fields involved.
                MyTaskInfo.TaskMaskObject = MyTaskMask
                MyTaskInfo.UseTaskMask = True
                underlyingEstimate.WriteTaskInfo(MyTaskInfo, HexID)
            End If
        Catch ex As Exception
            ' Every failure, including conversion errors from the loop, surfaces as TaskWriteError
            ' with the row's hex index in the message.
            Dim ErrMessage As String = "Cannot write to WBS row " & HexID & "!" & vbCrLf & ex.Message
            Dim QdvErrorId As Int32 = ErrorIDs.TaskWriteError
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetFieldsValuesToDb", ErrMessage)
            Throw New QdvApiException(ErrMessage, QdvErrorId, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the DataMemo blob of the pending write. A string is wrapped in a new one-entry
    ''' BoQTaskImage whose single row carries it as Description. Any other value has to be a
    ''' BoQTaskImage already, or CType throws and the caller's Catch wraps the error. DataMemo is
    ''' also the field that GetCommentRows and SetCommentRows handle.
    ''' </summary>
    Private Sub WriteDecriptionFieldToWBS(Data As Object, ByRef MyTaskInfo As QDAPI.Estimate.TaskInfo, ByRef MyTaskMask As QDAPI.Estimate.TaskMask)
        ' Write Description
        If TypeOf (Data) Is String Then
            ' Deal with the data being given as a string
            Dim record As New BoQTaskImage
            record.SetSize(1)
            record.BoQTaskBuffer(0).Description = CStr(Data)
            MyTaskInfo.DataMemo = QDAPI.BlobManager.GetBytesImage(record)
        Else
            ' Do other processing
            MyTaskInfo.DataMemo = QDAPI.BlobManager.GetBytesImage(CType(Data, BoQTaskImage))
        End If
        ' Set in both branches so the caller's WriteTaskInfo includes the memo; ByRef passes the
        ' changes back to the caller's objects.
        MyTaskMask.DataMemo = True
    End Sub


    Public Overridable Sub SetFieldValue(ColumnName As String, NewValue As Object, Optional WriteWhereForBranches As Ixdaza.UserApi.PositionInWbsBranch = 0) _
        Implements ITask.SetFieldValue
        ' Writes one cell through the estimate form's EditBoQ and mirrors the value into the WBS
        ' workbook. The workbook and system-column guards throw before the Try; errors raised
        ' inside the Try are rewrapped.
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Wbs.Version)

        Dim QdvError As Integer
        Dim ErrMessage As String

        If IsNothing(wbsSheets._WBSWorkbook) Then
            ErrMessage = "Cannot write to WBS in this context!"
            QdvError = ErrorIDs.SpreadsheetGear
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSFieldValue", ErrMessage)
            Throw New QdvApiException(ErrMessage, QdvError)
        End If

        If _Wbs.IsSystemColumn(ColumnName) Then
            ErrMessage = "Cannot write to reserved WBS columns! Check at: " & ColumnName
            QdvError = ErrorIDs.ReservedWbsColumns
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSFieldValue", ErrMessage)
            Throw New QdvApiException(ErrMessage, QdvError)
        End If

        Try
            ' Get task info (the js)
            Dim MyTaskInfo As New QDAPI.Estimate.TaskInfo()
            Dim MyTaskMask As New QDAPI.Estimate.TaskMask()
            MyTaskMask.PosOnScreen = True
            MyTaskMask.IsAMinute = True
            MyTaskInfo.TaskMaskObject = MyTaskMask
            MyTaskInfo.UseTaskMask = True
            ' Only two fields are read: PosOnScreen picks the condensed-sheet row, and IsAMinute
            ' picks between the minute path and the branch path. This read runs under the current
            ' ProgressStatement.
            underlyingEstimate.GetTaskInfo(HexID, MyTaskInfo)
            ' Compute position
            Dim MyRowID As Integer = MyTaskInfo.PosOnScreen
            Dim BoQRow As Integer = 0, WBSStartRow As Integer = 0
            ' Get rows
            If Not IsNothing(wbsSheets._WBSCondensedSheet(MyRowID + 1, 226)) Then
                BoQRow = wbsSheets._WBSCondensedSheet(MyRowID + 1, 226).Number - 1
            End If
            If Not IsNothing(wbsSheets._WBSCondensedSheet(MyRowID + 1, 228)) Then
                WBSStartRow = wbsSheets._WBSCondensedSheet(MyRowID + 1, 228).Number - 1
            End If
            ' Get column position
            Dim MnemonicColumnID As Integer = -1
            ' The mnemonic is matched trimmed and without regard to case against the Wbs column
            ' mappings. The first match gives its column in the expanded sheet; no match throws
            ' MnemonicNotFound.
            For X As Integer = 0 To Wbs.ColumnMappings.Count - 1
                If Wbs.ColumnMappings(X).Mnemonic.Trim.ToLower = ColumnName.Trim.ToLower Then
                    ' Column position as expanded in WBS sheet
                    MnemonicColumnID = Wbs.ColumnMappings(X).PositionInExpanded
                    Exit For
                End If
            Next
            If MnemonicColumnID = -1 Then
                ErrMessage = "Column identifier doesn't exist in WBS! Check at: " & ColumnName
                QdvError = ErrorIDs.MnemonicNotFound
                ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSFieldValue", ErrMessage)
                Throw New QdvApiException(ErrMessage, QdvError)
            End If

            Dim NewValstr As Object = ""

            ' EditBoQ receives text. Nothing becomes an empty string, and any value IsNumeric
            ' accepts, numeric strings included, is formatted with 20 fixed decimals: 2.5 or "2.5"
            ' becomes "2.50000000000000000000", with the decimal separator of the current culture.
            ' The workbook mirror gets the original NewValue.
            If IsNothing(NewValue) Then
                NewValstr = ""
            ElseIf IsNumeric(NewValue) Then
                NewValstr = Format(NewValue, "0.00000000000000000000")
            Else
                NewValstr = NewValue.ToString
            End If
            ' A minute has a single row, so the value goes straight to its BoQ row, and
            ' WriteWhereForBranches is ignored.
            If MyTaskInfo.IsAMinute Then
                ' The written element is in fact a minute
                underlyingEstimate._InterfaceFrmEstimate.EditBoQ(BoQRow, MnemonicColumnID, CStr(NewValstr))
                ' The workbook cell is overwritten with a constant only when its formula does not
                ' mention condensed_boq; a cell whose formula mentions it is left to that formula.
                If InStr(wbsSheets._WBSWorkbook.Worksheets(1).Cells(BoQRow, MnemonicColumnID).Formula.ToLower, "condensed_boq") = 0 Then
                    wbsSheets._WBSWorkbook.Worksheets(1).Cells(BoQRow, MnemonicColumnID).Value = NewValue
                End If
            Else
                ' The written element is a suitable operation
                Dim BoQWritable As Boolean = False
                Dim TaskWritable As Boolean = False
                ' A branch needs its total row below its calculation row. When WBSStartRow is not
                ' greater than BoQRow, which includes both being 0 because the condensed cells
                ' were empty, InconsistentWbs is thrown.
                If WBSStartRow > BoQRow Then
                    ' If there is a start line, check protection, depending of mode.
                    Select Case WriteWhereForBranches
                        Case PositionInWbsBranch.CalculationRow
                            BoQWritable = True
                        Case PositionInWbsBranch.TotalRow
                            TaskWritable = True
                        Case Else
                            'PositionInWbsBranch.Automatic
                            If Not wbsSheets._WBSWorkbook.Worksheets(1).Cells(WBSStartRow, MnemonicColumnID).Locked Then
                                TaskWritable = True
                            ElseIf Not wbsSheets._WBSWorkbook.Worksheets(1).Cells(BoQRow, MnemonicColumnID).Locked Then
                                BoQWritable = True
                            End If
                    End Select

                    ' Same edit-then-mirror sequence as the minute path, applied to the row chosen
                    ' above.
                    If BoQWritable Then
                        'we write in BoQ line
                        underlyingEstimate._InterfaceFrmEstimate.EditBoQ(BoQRow, MnemonicColumnID, CStr(NewValstr))
                        If InStr(wbsSheets._WBSWorkbook.Worksheets(1).Cells(BoQRow, MnemonicColumnID).Formula.ToLower, "condensed_boq") = 0 Then
                            wbsSheets._WBSWorkbook.Worksheets(1).Cells(BoQRow, MnemonicColumnID).Value = NewValue
                        End If
                    ElseIf TaskWritable Then
                        'we write in the WBS+ line
                        underlyingEstimate._InterfaceFrmEstimate.EditBoQ(WBSStartRow, MnemonicColumnID, CStr(NewValstr))
                        If InStr(wbsSheets._WBSWorkbook.Worksheets(1).Cells(WBSStartRow, MnemonicColumnID).Formula.ToLower, "condensed_boq") = 0 Then
                            wbsSheets._WBSWorkbook.Worksheets(1).Cells(WBSStartRow, MnemonicColumnID).Value = NewValue
                        End If
                    Else
                        'the field is protected
                        ErrMessage = "Cannot write to protected fields of the WBS! Check at: " & HexID & " / " & ColumnName
                        QdvError = ErrorIDs.ProtectedWbsFields
                        ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSFieldValue", ErrMessage)
                        Throw New QdvApiException(ErrMessage, QdvError)
                    End If
                Else
                    ErrMessage = "Consistency of WBS looks altered. Please repaint the WBS view! Check at: " & HexID & " / " & ColumnName
                    QdvError = ErrorIDs.InconsistentWbs
                    ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSFieldValue", ErrMessage)
                    Throw New QdvApiException(ErrMessage, QdvError)
                End If
            End If
            ' Reached only when one of the write paths finished without throwing.
            apiEstimate._CounterFieldsChanged += 1
        Catch ex As Exception
            ' Every exception, including the specific QdvApiExceptions thrown above, leaves with
            ' the ID WbsCellProtection; the specific exception survives as the inner exception.
            ErrMessage = "Cannot write to field! Check at: " & HexID & " / " & ColumnName & vbCrLf & ex.Message
            QdvError = ErrorIDs.WbsCellProtection
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSFieldValue", ErrMessage)
            Throw New QdvApiException(ErrMessage, QdvError, ex)
        End Try
    End Sub

    Public Function GetBlob(ByVal columnName As String) As Byte() Implements ITask.GetBlob
        Dim objValue As Object = Nothing
        ' The WBS version is used as ProgressStatement for the whole read, and the previous value
        ' is restored in Finally, including on early return and on error.
        Dim currentProgressStatement As Integer = underlyingEstimate.ProgressStatement
        Try
            underlyingEstimate.ProgressStatement = Wbs.Version.Version
            ' ReSharper disable once SwitchStatementMissingSomeCases
            Select Case columnName.ToLower
                ' Matching ignores case, and MnemonicFieldName turns the name into the stored
                ' spelling, so "_workbook" looks up ColumnID "_WorkBook".
                Case "_WorkBook".ToLower, "_Document".ToLower 'This code handles _Document and _WorkBook in the same call.

                    Dim MnemonicFieldName As String = ""
                    If columnName.ToLower = "_WorkBook".ToLower Then
                        MnemonicFieldName = "_WorkBook"
                    ElseIf columnName.ToLower = "_Document".ToLower Then
                        MnemonicFieldName = "_Document"
                    End If
                    ' The progress statement and the column id are concatenated into the SQL text,
                    ' while the hex index is bound as the @BOQHexIndex parameter. Only the first
                    ' returned row is used.
                    Dim FilterString As String = "WHERE ProgressStatementItBelongs = " & underlyingEstimate.ProgressStatement & " AND ColumnID = '" & MnemonicFieldName & "'"
                    Dim SearchedHexId As String = HexID
                    If SearchedHexId <> "" Then FilterString &= " AND BOQHexIndex = @BOQHexIndex"
                    Dim DataBoQFreeColsCmd As System.Data.Common.DbCommand = Nothing
                    Dim DataboqfreecolsAdapter As System.Data.Common.DbDataAdapter = Nothing
                    Dim DataboqfreecolsTable As DataTable = Nothing
                    Try
                        DataBoQFreeColsCmd = underlyingEstimate.ConMgr.CreateCommand("Select Anydocument from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & FilterString)
                        If SearchedHexId <> "" Then DataBoQFreeColsCmd.AddParameter("@BOQHexIndex", DbType.String, SearchedHexId)
                        DataboqfreecolsAdapter = underlyingEstimate.ConMgr.CreateDataAdapter(DataBoQFreeColsCmd)
                        DataboqfreecolsTable = New DataTable()
                        DataboqfreecolsAdapter.Fill(DataboqfreecolsTable)
                        ' With no row, or with a DBNull document, control leaves the Select with
                        ' objValue still Nothing and the method returns Nothing. A stored document
                        ' is decompressed before it is returned.
                        If Not (DataboqfreecolsTable.Rows.Count = 0 OrElse IsDBNull(DataboqfreecolsTable.Rows(0)("Anydocument"))) Then
                            Dim CompressedContent As Byte() = CType(DataboqfreecolsTable.Rows(0)("Anydocument"), Byte())
                            Return underlyingEstimate.MyAPI.InflateByteArray(CompressedContent)
                        End If
                    Finally
                        ' Disposed in reverse order of creation, whether the query returned, found
                        ' nothing or threw.
                        If Not IsNothing(DataboqfreecolsTable) Then DataboqfreecolsTable.Dispose()
                        If Not IsNothing(DataboqfreecolsAdapter) Then DataboqfreecolsAdapter.Dispose()
                        If Not IsNothing(DataBoQFreeColsCmd) Then DataBoQFreeColsCmd.Dispose()
                    End Try
                Case "_MinuteWorkBook".ToLower 'hidden reserved field that contains the entire uncompressed contents of an excel minute workbook as a byte array.
                    Dim rowType As QDAPI.Common.RowType
                    ' The minute workbook is the EmbeddedExcel row-info blob, read with 0 as the
                    ' second argument; rowType is required by the call but not used.
                    objValue = underlyingEstimate.GetRowInfoBlob(HexID, 0, "EmbeddedExcel", rowType)
                Case Else
                    Dim errMessage As String = "Only _Workbook, _Document, _MinuteWorkbook are supported as column names"
                    Dim errId As ErrorIDs = ErrorIDs.UnsupportedMnemonicId
                    ' 返回错误信息
                    ErrorHandling.SetGlobalErrorMessageIfEmpty("GetBlob", errMessage)
                    ' Thrown inside the Try, so the caller receives it rewrapped as GeneralError
                    ' with the ErrorReadingField text.
                    Throw New QdvApiException(errMessage, errId)
            End Select

            ' Only the _MinuteWorkBook case assigns objValue, so its bytes come back unchanged; a
            ' value that is not a Byte array gives Nothing.
            If Not IsNothing(objValue) AndAlso (TypeOf (objValue) Is Byte()) Then
                If columnName.ToLower = "_MinuteWorkBook".ToLower Then
                    Return CType(objValue, Byte())
                End If

                Dim FileName As String = underlyingEstimate.MyAPI.GetFileNameFromZippedByteArray(CType(objValue, Byte()))
                Return underlyingEstimate.MyAPI.InflateByteArray(CType(objValue, Byte()))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetBlob", My.Resources.ErrorReadingField & " " & columnName & vbCrLf &
                                                       ex.Message)
            Throw New QdvApiException(My.Resources.ErrorReadingField & " " & columnName, ErrorIDs.GeneralError, ex)
        Finally
            ' Restores the ProgressStatement saved before the Try.
            underlyingEstimate.ProgressStatement = currentProgressStatement
        End Try
    End Function

    Public Sub StoreBlob(columnName As String, blob As Byte()) Implements ITask.StoreBlob
        ' Counterpart of GetBlob. _WorkBook and _Document are compressed into
        ' DataBoQFreeCols.Anydocument, which GetBlob inflates. _MinuteWorkBook goes to the
        ' EmbeddedExcel row-info blob, which GetBlob returns as is. Unlike GetBlob, this method
        ' uses the estimate's current ProgressStatement rather than the WBS version.
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Wbs.Version)
        Try
            Dim anydocumentText As String = "Written from macros.docx"
            Dim idInBoqTable As Int64
            ' ReSharper disable once SwitchStatementMissingSomeCases
            Select Case columnName.ToLower
                ' As in GetBlob, the case-insensitive name becomes the stored spelling of
                ' ColumnID.
                Case "_WorkBook".ToLower, "_Document".ToLower
                    'This code handles _Document and _WorkBook in the same call.
                    Dim MnemonicFieldName As String = ""
                    If columnName.ToLower = "_WorkBook".ToLower Then
                        MnemonicFieldName = "_WorkBook"
                    ElseIf columnName.ToLower = "_Document".ToLower Then
                        MnemonicFieldName = "_Document"
                    End If
                    Dim knownHexId As String = HexID
                    Using sqlGetRowId As System.Data.Common.DbCommand = _
                        underlyingEstimate.ConMgr.CreateCommand("Select RowID From BoQ Where ProgressStatementItBelongs = 0" & underlyingEstimate.ProgressStatement & " AND BoQHexIndex = @BoQHexIndex")
                    sqlGetRowId.AddParameter("@BoQHexIndex", DbType.String, knownHexId)
                    ' The task's RowID becomes the IDInBoQ key of the free-column row. Clearing
                    ' the parameters lets the same command object be reused for the update and the
                    ' insert.
                    idInBoqTable = CLng(sqlGetRowId.ExecuteScalar())
                    sqlGetRowId.Parameters.Clear()
                    ' HexID is length-checked in the constructor, so the compressed write runs
                    ' unless an override changes HexID.
                    If knownHexId.Length = 24 Then
                        Dim fileId As Byte() = underlyingEstimate.MyAPI.CompressByteArray(blob, "MyName")
                        'DataBoQFreeCols
                        sqlGetRowId.CommandText = "Update DataBoQFreeCols Set Anydocument = @Anydocument, TextValue = '" & anydocumentText & "' Where IDInBoQ = " & idInBoqTable & " AND ColumnID = '" & MnemonicFieldName & "'"
                        sqlGetRowId.AddParameter("@Anydocument", DbType.[Binary], fileId)
                        ' Upsert: the row for this RowID and ColumnID is updated, and a new one is
                        ' inserted only when the update touched no rows. Repeated calls therefore
                        ' keep one row per task and column, with TextValue set to a fixed label.
                        If sqlGetRowId.ExecuteNonQuery() = 0 Then
                            sqlGetRowId.CommandText = "Insert Into DataBoQFreeCols (IdInBoQ, ColumnID, Anydocument, TextValue) Values (" & idInBoqTable & ", '" & MnemonicFieldName & "', @Anydocument, '" & anydocumentText & "')"
                            sqlGetRowId.ExecuteNonQuery()
                        End If
                        ' Flags the estimate as changed once the SQL write has run.
                        underlyingEstimate.mustrecord = True
                    End If
                    End Using
                Case "_MinuteWorkBook".ToLower
                    ' The dictionary key names the row-info field, the same EmbeddedExcel name
                    ' that GetBlob reads; the boolean arguments are passed positionally to
                    ' WriteRowInfo.
                    Dim dico As New Dictionary(Of String, Object)
                    dico.Add("EmbeddedExcel", blob)
                    Dim rowInfoResult As Boolean = False
                    underlyingEstimate.WriteRowInfo(dico, HexID, 0, False, True, True, False, False, rowInfoResult, False, False)
                Case Else
                    Dim errMessage As String = "Only _Workbook, _Document, _MinuteWorkbook are supported as column names"
                    Dim errId As ErrorIDs = ErrorIDs.UnsupportedMnemonicId
                    ' 返回错误信息
                    ErrorHandling.SetGlobalErrorMessageIfEmpty("StoreBlob", errMessage)
                    Throw New QdvApiException(errMessage, errId)
            End Select

        Catch ex As Exception
            ' All failures, including the unsupported-name throw, come out as MnemonicNotFound.
            ' The global message uses the ErrorWrittingToField text, while the exception text uses
            ' ErrorReadingField.
            ErrorHandling.SetGlobalErrorMessageIfEmpty("StoreBlob", My.Resources.ErrorWrittingToField & " " & columnName & vbCrLf & ex.Message)
            Throw New QdvApiException(My.Resources.ErrorReadingField & " " & columnName, ErrorIDs.MnemonicNotFound, ex)
        End Try
    End Sub

    Public Overridable Function CreateNewSubTask() As ITask Implements ITask.CreateNewSubTask
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Wbs.Version)
        ' Creating the row and linking it into the tree is left to the Wbs; this method adds only
        ' the editability check.
        Return Wbs.CreateNewSubTask(Me)
    End Function

    ''' <summary>
    ''' Works in two passes over ColumnIDs. The first sets TaskMask flags for standard mnemonics and
    ''' collects free columns. After one GetFreeColumnValues call and one GetTaskInfo call, the
    ''' second pass copies values out under canonical key names.
    ''' </summary>
    Public Overridable Function GetFieldsValuesFromDb(ColumnIDs As List(Of String)) As Dictionary(Of String, Object) Implements _
        ITask.GetFieldsValuesFromDb
        Dim QdvError As Integer
        Dim ErrMessage As String

        Dim MyCollection As New Dictionary(Of String, Object)
        Dim MyTaskInfo As New QDAPI.Estimate.TaskInfo()
        Dim MyTaskMask As New QDAPI.Estimate.TaskMask()
        Dim AtLeastOneRead As Boolean = False

        ' Free WBS columns requested by the caller, read separately from the standard fields.
        Dim reservedFields As New List(Of String)
        Try

            ' Check mnemonics
            For Each ColumnID As String In ColumnIDs

                Select Case ColumnID.ToLower
                    Case "WBS_Description".ToLower
                        MyTaskMask.Description = True
                        AtLeastOneRead = True

                    Case "WBS_Guid".ToLower
                        MyTaskMask.Guid = True
                        AtLeastOneRead = True

                    ' WBS_Level has no field of its own. It is derived from HexIndex in the second
                    ' pass, so both mnemonics set the HexIndex flag.
                    Case "WBS_HexIndex".ToLower, "WBS_Level".ToLower
                        MyTaskMask.HexIndex = True
                        AtLeastOneRead = True

                    Case "WBS_Incidence".ToLower
                        MyTaskMask.Coeff = True
                        AtLeastOneRead = True

                    Case "WBS_InternalQuantity".ToLower
                        MyTaskMask.InternalQuantity = True
                        AtLeastOneRead = True
                    Case "WBS_InternalQuantityOptions".ToLower
                        MyTaskMask.InternalQuantityWithOptions = True
                        AtLeastOneRead = True
                    Case "WBS_IsAMinute".ToLower
                        MyTaskMask.IsAMinute = True
                        AtLeastOneRead = True
                    Case "WBS_ByTotal".ToLower
                        MyTaskMask.ByTotal = True
                        AtLeastOneRead = True

                    Case "WBS_IsOption".ToLower
                        MyTaskMask.IsAnOption = True
                        AtLeastOneRead = True

                    Case "WBS_Item".ToLower
                        MyTaskMask.Label = True
                        AtLeastOneRead = True
                    Case "WBS_Owner".ToLower
                        MyTaskMask.TheTaskOwner = True
                        AtLeastOneRead = True

                    Case "WBS_Quantity".ToLower
                        MyTaskMask.Quantity = True
                        AtLeastOneRead = True

                    Case "WBS_SellingPriceBeforeCoeffPerUnit".ToLower
                        MyTaskMask.SellingPricePerUnit = True
                        AtLeastOneRead = True

                    Case "WBS_ForcedCoeff".ToLower
                        MyTaskMask.ForcedCoeff = True
                        AtLeastOneRead = True
                    Case "WBS_ForcedMode".ToLower
                        MyTaskMask.ForcedMode = True
                        AtLeastOneRead = True
                    Case "WBS_ForcedSellingPricePerUnit".ToLower
                        MyTaskMask.ForcedSellingPricePerUnit = True
                        AtLeastOneRead = True
                    Case "WBS_ForcedSellingTotalPrice".ToLower
                        MyTaskMask.ForcedSellingTotalPrice = True
                        AtLeastOneRead = True
                    Case "WBS_CostDataFromMinute".ToLower
                        MyTaskMask.CostDataFromMinute = True
                        AtLeastOneRead = True

                    Case "WBS_SellingDataFromMinute".ToLower
                        MyTaskMask.SellingDataFromMinute = True
                        AtLeastOneRead = True
                    Case "WBS_CostPerUnit".ToLower
                        MyTaskMask.PricePerUnit = True
                        AtLeastOneRead = True

                    Case "WBS_TotalCost".ToLower
                        MyTaskMask.TotalPrice = True
                        AtLeastOneRead = True
                    Case "WBS_SPPerUnitAfterCoeffs".ToLower
                        MyTaskMask.SPPerUnitAfterCoeffs = True
                        AtLeastOneRead = True

                    Case "WBS_SPTotalAfterCoeffs".ToLower
                        MyTaskMask.SPTotalAfterCoeffs = True
                        AtLeastOneRead = True
                    Case "WBS_TypeOfLink".ToLower
                        MyTaskMask.TypeOfLink = True
                        AtLeastOneRead = True

                    Case "WBS_CostDataIsWrong".ToLower
                        MyTaskMask.DataIsWrong = True
                        AtLeastOneRead = True
                    Case "WBS_SellingDataIsWrong".ToLower
                        MyTaskMask.SellingDataIsWrong = True
                        AtLeastOneRead = True
                    Case "BOQLinkedToParent".ToLower
                        MyTaskMask.LinkedToParent = True
                        AtLeastOneRead = True

                    Case Else
                        ' A name that is neither standard nor a free column sets the global
                        ' message and stops the first pass without throwing. Names after it get no
                        ' mask flag or free-column entry.
                        If underlyingEstimate.IsFreeWbsColumn(ColumnID) Then
                            reservedFields.Add(ColumnID)
                        Else
                            ErrMessage = "Mnemonic " & ColumnID & " doesn't match a valid column which can be read from this estimate!"
                            QdvError = ErrorIDs.InvalidMnemonicInWbs
                            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetFieldsValuesFromDb", ErrMessage)
                            Exit For
                        End If
                End Select


            Next

            ' Skipped entirely when no free columns were asked for, so GetFreeColumnValues is not
            ' called in that case.
            If reservedFields.Any Then
                ' Get the list of reserved columns and values
                Dim columnsWithValues As Dictionary(Of String, Object) = Nothing
                ' Both reads below run with ProgressStatement set to the WBS version and restore
                ' the previous value even when they fail.
                Dim progressStatement As Integer = underlyingEstimate.ProgressStatement
                Try
                    underlyingEstimate.ProgressStatement = Wbs.Version.Version
                    columnsWithValues = underlyingEstimate.GetFreeColumnValues(HexID)
                Finally
                    underlyingEstimate.ProgressStatement = progressStatement
                End Try

                ' Build the return collection
                For Each reservedField As String In reservedFields
                    ' Values are looked up by the hex index joined to the column name, for example
                    ' the 24-character index followed by "MyCol". A missing key gives an empty
                    ' string, and the free column keeps the caller's spelling as its key.
                    If columnsWithValues.ContainsKey(HexID & reservedField) Then
                        MyCollection.Add(reservedField, columnsWithValues(HexID & reservedField))
                    Else
                        MyCollection.Add(reservedField, "")
                    End If
                Next
            End If

            ' Get the standard columns
            If AtLeastOneRead Then
                MyTaskInfo.TaskMaskObject = MyTaskMask
                MyTaskInfo.UseTaskMask = True

                ' GetTaskInfo fills only the fields whose flags were set in the first pass.
                Dim progressStatement = underlyingEstimate.ProgressStatement
                Try
                    underlyingEstimate.ProgressStatement = Wbs.Version.Version
                    underlyingEstimate.GetTaskInfo(HexID, MyTaskInfo)
                Finally
                    underlyingEstimate.ProgressStatement = progressStatement
                End Try

                ' Keys use the canonical spelling and the dictionary compares them
                ' case-sensitively, so a caller who passed "wbs_item" has to look up "WBS_Item".
                ' WBS_CostPerUnit and WBS_TotalCost come back under CostPerUnit and TotalCost.
                For Each ColumnID As String In ColumnIDs

                    Select Case ColumnID.ToLower
                        Case "WBS_Description".ToLower
                            MyCollection.Add("WBS_Description", MyTaskInfo.Description)
                        Case "WBS_Guid".ToLower
                            MyCollection.Add("WBS_Guid", MyTaskInfo.Guid)
                        Case "WBS_HexIndex".ToLower
                            MyCollection.Add("WBS_HexIndex", MyTaskInfo.HexIndex)
                        Case "WBS_Level".ToLower
                            ' The level is recomputed from the returned index, not taken from this
                            ' object's DepthLevel.
                            MyCollection.Add("WBS_Level", QDAPI.CommonFunctions.GetLevel(MyTaskInfo.HexIndex))
                        Case "WBS_Incidence".ToLower
                            MyCollection.Add("WBS_Incidence", MyTaskInfo.Coeff)
                        Case "WBS_InternalQuantity".ToLower
                            MyCollection.Add("WBS_InternalQuantity", MyTaskInfo.InternalQuantity)
                        Case "WBS_InternalQuantityOptions".ToLower
                            MyCollection.Add("WBS_InternalQuantityOptions", MyTaskInfo.InternalQuantityWithOptions)
                        Case "WBS_IsAMinute".ToLower
                            MyCollection.Add("WBS_IsAMinute", MyTaskInfo.IsAMinute)
                        Case "WBS_ByTotal".ToLower
                            MyCollection.Add("WBS_ByTotal", MyTaskInfo.ByTotal)
                        Case "WBS_IsOption".ToLower
                            MyCollection.Add("WBS_IsOption", MyTaskInfo.IsAnOption)
                        Case "WBS_Item".ToLower
                            MyCollection.Add("WBS_Item", MyTaskInfo.Label)
                        Case "WBS_Owner".ToLower
                            MyCollection.Add("WBS_Owner", MyTaskInfo.TheTaskOwner)
                        Case "WBS_Quantity".ToLower
                            MyCollection.Add("WBS_Quantity", MyTaskInfo.Quantity)
                        Case "WBS_SellingPriceBeforeCoeffPerUnit".ToLower
                            MyCollection.Add("WBS_SellingPriceBeforeCoeffPerUnit", MyTaskInfo.SellingPricePerUnit)
                        Case "WBS_ForcedCoeff".ToLower
                            MyCollection.Add("WBS_ForcedCoeff", MyTaskInfo.ForcedCoeff)
                        Case "WBS_ForcedMode".ToLower
                            MyCollection.Add("WBS_ForcedMode", MyTaskInfo.ForcedMode)
                        Case "WBS_ForcedSellingPricePerUnit".ToLower
                            MyCollection.Add("WBS_ForcedSellingPricePerUnit", MyTaskInfo.ForcedSellingPricePerUnit)
                        Case "WBS_ForcedSellingTotalPrice".ToLower
                            MyCollection.Add("WBS_ForcedSellingTotalPrice", MyTaskInfo.ForcedSellingTotalPrice)
                        Case "WBS_CostDataFromMinute".ToLower
                            MyCollection.Add("WBS_CostDataFromMinute", MyTaskInfo.CostDataFromMinute)
                        Case "WBS_SellingDataFromMinute".ToLower
                            MyCollection.Add("WBS_SellingDataFromMinute", MyTaskInfo.SellingDataFromMinute)
                        Case "WBS_CostPerUnit".ToLower
                            MyCollection.Add("CostPerUnit", MyTaskInfo.PricePerUnit)
                        Case "WBS_TotalCost".ToLower
                            MyCollection.Add("TotalCost", MyTaskInfo.TotalPrice)
                        Case "WBS_SPPerUnitAfterCoeffs".ToLower
                            MyCollection.Add("WBS_SPPerUnitAfterCoeffs", MyTaskInfo.SPPerUnitAfterCoeffs)
                        Case "WBS_SPTotalAfterCoeffs".ToLower
                            MyCollection.Add("WBS_SPTotalAfterCoeffs", MyTaskInfo.SPTotalAfterCoeffs)
                        Case "WBS_TypeOfLink".ToLower
                            MyCollection.Add("WBS_TypeOfLink", MyTaskInfo.TypeOfLink)
                        Case "WBS_CostDataIsWrong".ToLower
                            MyCollection.Add("WBS_CostDataIsWrong", MyTaskInfo.DataIsWrong)
                        Case "WBS_SellingDataIsWrong".ToLower
                            MyCollection.Add("WBS_SellingDataIsWrong", MyTaskInfo.SellingDataIsWrong)
                        Case "BOQLinkedToParent".ToLower
                            MyCollection.Add("BOQLinkedToParent", MyTaskInfo.LinkedToParent)

                    End Select
                Next

            End If
            ' Standard and free columns share one dictionary; a name repeated in ColumnIDs makes
            ' Add throw, and the error surfaces as TaskReadError.
            Return MyCollection
        Catch ex As Exception
            ErrMessage = "Cannot read from WBS row " & HexID & "!" & vbCrLf & ex.Message
            QdvError = ErrorIDs.TaskReadError
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetFieldsValuesFromDb", ErrMessage)
            Throw New QdvApiException(ErrMessage, QdvError, ex)
        End Try
    End Function


    ''' <summary>
    ''' Reads one value from the WBS workbook rather than the database. Row and column lookup match
    ''' SetFieldValue, but here the hex length is checked again and the task info is read under the
    ''' WBS version.
    ''' </summary>
    Public Overridable Function GetFieldValue(ColumnName As String, ReadWhereForBranches As PositionInWbsBranch) As Object Implements ITask.GetFieldValue
        Dim QdvError As Integer = 0
        Dim ErrMessage As String = ""

        If Len(HexID) <> 24 Then
            ErrMessage = "Length of HexID must be 24 characters!"
            QdvError = ErrorIDs.InvalidTaskHexCode
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetFieldValue", ErrMessage)
            Throw New QdvApiException(ErrMessage, QdvError)
        End If

        If IsNothing(wbsSheets._WBSWorkbook) Then
            ErrMessage = "Cannot read from WBS in this context!"
            QdvError = ErrorIDs.SpreadsheetGear
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetFieldValue", ErrMessage)
            Throw New QdvApiException(ErrMessage, QdvError)
        End If

        Try
            ' Get task info (the js)
            Dim MyTaskInfo As New QDAPI.Estimate.TaskInfo()
            Dim MyTaskMask As New QDAPI.Estimate.TaskMask()
            MyTaskMask.PosOnScreen = True
            MyTaskMask.IsAMinute = True
            MyTaskInfo.TaskMaskObject = MyTaskMask
            MyTaskInfo.UseTaskMask = True
            Dim progressStatement As Integer = underlyingEstimate.ProgressStatement
            Try
                underlyingEstimate.ProgressStatement = Wbs.Version.Version
                underlyingEstimate.GetTaskInfo(HexID, MyTaskInfo)
            Finally
                underlyingEstimate.ProgressStatement = progressStatement
            End Try

            ' Compute position
            Dim MyRowID As Integer = MyTaskInfo.PosOnScreen

            ' Reserved mnemonics skip the column mappings and are read straight from the first
            ' worksheet at the task's condensed row; for example, WBS_Quantity reads column 3 of
            ' row MyRowID + 1. This path returns the raw value, Nothing included.
            Dim SelectColumnInCondensed As Integer = GetColumnPositionInCondensedForReservedFields(ColumnName)
            If SelectColumnInCondensed > -1 Then
                Return wbsSheets._WBSWorkbook.Worksheets(0).Cells(MyRowID + 1, SelectColumnInCondensed).Value
            End If

            ' Rows come from condensed columns 226 and 228, converted to 0-based numbers exactly
            ' as in SetFieldValue.
            Dim BoQRow As Integer = 0
            Dim WBSStartRow As Integer = 0
            ' Get rows
            If Not IsNothing(wbsSheets._WBSCondensedSheet(MyRowID + 1, 226)) Then
                BoQRow = wbsSheets._WBSCondensedSheet(MyRowID + 1, 226).Number - 1
            End If
            If Not IsNothing(wbsSheets._WBSCondensedSheet(MyRowID + 1, 228)) Then
                WBSStartRow = wbsSheets._WBSCondensedSheet(MyRowID + 1, 228).Number - 1
            End If

            ' Get column position
            Dim MnemonicColumnID As Integer = -1
            For X As Integer = 0 To Wbs.ColumnMappings.Count - 1
                If Wbs.ColumnMappings(X).Mnemonic.Trim.ToLower = ColumnName.Trim.ToLower Then
                    ' Column position as expanded in WBS sheet
                    MnemonicColumnID = Wbs.ColumnMappings(X).PositionInExpanded
                    Exit For
                End If
            Next
            If MnemonicColumnID = -1 Then
                ErrMessage = "Column identifier doesn't exist in WBS! Check at: " & ColumnName
                QdvError = ErrorIDs.MnemonicNotFound
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetFieldValue", ErrMessage)
                Throw New QdvApiException(ErrMessage, QdvError)
            End If

            ' On every path below an empty cell comes back as an empty string rather than Nothing.
            If MyTaskInfo.IsAMinute Then
                ' Read the BoQ row
                Dim readValue As Object = wbsSheets._WBSWorkbook.Worksheets(1).Cells(BoQRow, MnemonicColumnID).Value()
                If IsNothing(readValue) Then readValue = ""
                Return readValue
            Else
                ' For branches the caller's mode chooses between the calculation row and the total
                ' row; minutes ignore the mode.
                Select Case ReadWhereForBranches
                    Case PositionInWbsBranch.CalculationRow
                        Dim readValue As Object = wbsSheets._WBSWorkbook.Worksheets(1).Cells(BoQRow, MnemonicColumnID).Value()
                        If IsNothing(readValue) Then readValue = ""
                        Return readValue
                    Case PositionInWbsBranch.TotalRow
                        Dim readValue As Object = wbsSheets._WBSWorkbook.Worksheets(1).Cells(WBSStartRow, MnemonicColumnID).Value()
                        If IsNothing(readValue) Then readValue = ""
                        Return readValue
                    Case Else
                        'PositionInWbsBranch.Automatic
                        If wbsSheets._WBSWorkbook.Worksheets(1).Cells(WBSStartRow, MnemonicColumnID).Text.Trim = "" Then
                            Dim readValue As Object = wbsSheets._WBSWorkbook.Worksheets(1).Cells(BoQRow, MnemonicColumnID).Value()
                            If IsNothing(readValue) Then readValue = ""
                            Return readValue
                        Else
                            Dim readValue As Object = wbsSheets._WBSWorkbook.Worksheets(1).Cells(WBSStartRow, MnemonicColumnID).Value()
                            If IsNothing(readValue) Then readValue = ""
                            Return readValue
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Every failure, including MnemonicNotFound from above, is rewrapped with the ID
            ' GeneralError.
            ErrMessage = "Cannot read from WBS Check at: " & ColumnName & vbCrLf & ex.Message
            QdvError = ErrorIDs.GeneralError
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetFieldValue", ErrMessage)
            Throw New QdvApiException(ErrMessage, QdvError, ex)
        End Try
    End Function

    ''' <summary>
    ''' Maps reserved mnemonics to fixed column indexes of the condensed sheet and returns -1 for
    ''' anything else, which sends GetFieldValue to the column mappings. Columns 226 and 228 are the
    ''' ones SetFieldValue and GetFieldValue read to find a task's BoQ and total rows.
    ''' </summary>
    Private Function GetColumnPositionInCondensedForReservedFields(Mnemonic As String) As Integer
        Dim SelectColumnInCondensed As Integer = -1
        Select Case Mnemonic.ToLower
            Case "WBS_HexIndex".ToLower : SelectColumnInCondensed = 220
            Case "WBS_IsATask".ToLower : SelectColumnInCondensed = 221
            Case "WBS_Level".ToLower : SelectColumnInCondensed = 222
            Case "WBS_ByTotal".ToLower : SelectColumnInCondensed = 223
            ' WBS_IsOption and WBS_IsOptional are two names for the same column.
            Case "WBS_IsOption".ToLower, "WBS_IsOptional".ToLower : SelectColumnInCondensed = 224
            Case "WBS_IsForced".ToLower : SelectColumnInCondensed = 229
            Case "WBS_OrdinalPosition".ToLower : SelectColumnInCondensed = 226
            Case "WBS_RowWithTotal".ToLower : SelectColumnInCondensed = 228
            Case "WBS_Item".ToLower : SelectColumnInCondensed = 0
            Case "WBS_Description".ToLower : SelectColumnInCondensed = 1
            Case "WBS_Unit".ToLower : SelectColumnInCondensed = 2
            Case "WBS_Quantity".ToLower : SelectColumnInCondensed = 3
            Case "WBS_CostPerUnit".ToLower : SelectColumnInCondensed = 4
            Case "WBS_CostTotal".ToLower : SelectColumnInCondensed = 5
            Case "WBS_Incidence".ToLower : SelectColumnInCondensed = 6
            Case "WBS_SellingPriceBeforeCoeffPerUnit".ToLower : SelectColumnInCondensed = 7
            Case "WBS_SellingPriceBeforeCoeffTotal".ToLower : SelectColumnInCondensed = 8
            Case "WBS_MarketCoeff1".ToLower : SelectColumnInCondensed = 9
            Case "WBS_MarketCoeff2".ToLower : SelectColumnInCondensed = 10
            Case "WBS_MarketCoeff3".ToLower : SelectColumnInCondensed = 11
            Case "WBS_MarketCoeff4".ToLower : SelectColumnInCondensed = 12
            Case "WBS_MarketCoeff5".ToLower : SelectColumnInCondensed = 13
            Case "WBS_ResultingFactor".ToLower : SelectColumnInCondensed = 14
            Case "WBS_SellingPricePerunit".ToLower : SelectColumnInCondensed = 15
            Case "WBS_SellingPriceTotal".ToLower : SelectColumnInCondensed = 16
            Case "WBS_Incidence2".ToLower : SelectColumnInCondensed = 17
            Case "WBS_CalculatedSellingPricePerUnit".ToLower : SelectColumnInCondensed = 18
            Case "WBS_CalculatedSellingPriceTotal".ToLower : SelectColumnInCondensed = 19
        End Select
        Return SelectColumnInCondensed
    End Function

    ''' <summary>
    ''' Reads only the DataMemo blob, turns it into a BoQTaskImage and loads the comment rows from
    ''' it. It runs under the current ProgressStatement, and on failure it wraps the error as
    ''' TaskReadError without setting the global error message.
    ''' </summary>
    Public Function GetCommentRows() As ITaskCommentRows Implements ITask.GetCommentRows
        Try
            ' Get the memo data
            Dim MyTaskMask As New QDAPI.Estimate.TaskMask()
            MyTaskMask.DataMemo = True
            Dim MyTaskInfo As New QDAPI.Estimate.TaskInfo()
            MyTaskInfo.TaskMaskObject = MyTaskMask
            MyTaskInfo.UseTaskMask = True
            underlyingEstimate.GetTaskInfo(HexID, MyTaskInfo)
            Dim RawData As BoQTaskImage = QDAPI.BlobManager.GetBoqTaskImage(MyTaskInfo.DataMemo)

            ' Convert
            Dim Rows As New TaskCommentRows
            Rows.LoadFromBoQTaskImage(RawData)

            ' Ok
            Return Rows

        Catch ex As Exception
            Throw New QdvApiException("Cannot read from WBS row " & HexID & "!" & vbCrLf & ex.Message, ErrorIDs.TaskReadError, ex)
        End Try
    End Function

    ''' <summary>
    ''' Reverse of GetCommentRows: the rows become a BoQTaskImage, which is serialized into DataMemo
    ''' and written with only the DataMemo flag in the mask. WriteDecriptionFieldToWBS fills the
    ''' same DataMemo field; failures are wrapped as TaskWriteError.
    ''' </summary>
    Public Sub SetCommentRows(rows As ITaskCommentRows) Implements ITask.SetCommentRows
        Try
            ' Get the memo data
            Dim MyTaskMask As New QDAPI.Estimate.TaskMask()
            MyTaskMask.DataMemo = True
            Dim MyTaskInfo As New QDAPI.Estimate.TaskInfo()
            MyTaskInfo.TaskMaskObject = MyTaskMask
            MyTaskInfo.UseTaskMask = True
            MyTaskInfo.DataMemo = QDAPI.BlobManager.GetBytesImage(TaskCommentRows.ConvertToBoQTaskImage(rows))

            ' Write the data to the qrf
            underlyingEstimate.WriteTaskInfo(MyTaskInfo, HexID)

        Catch ex As Exception
            Throw New QdvApiException("Cannot write to WBS row " & HexID & "!" & vbCrLf & ex.Message, ErrorIDs.TaskWriteError, ex)
        End Try
    End Sub
End Class
