Imports Ixdaza.UserApi
Imports Ixdaza.CommonApi

Partial Friend Class Minute
    Implements IMinute

    ''' <summary>
    ''' Holds the line number of a row that matches UpdateValuesConditionally.
    ''' </summary>
    Private Class TmpMinute
        ''' <summary>
        ''' Declared without a type, so it holds Object. Callers convert it with CInt.
        ''' </summary>
        Public Property LineNr
    End Class

    Private ReadOnly underlyingEstimate As QDAPI.Estimate
    Private ReadOnly apiEstimate As QDVEstimate
    Private ReadOnly _Task As Task

    Public ReadOnly Property Task As ITask Implements IMinute.Task
        Get
            Return _Task
        End Get
    End Property

    Private Property MinuteTbl As DataTable
    ''' <summary>
    ''' Stored on the Task rather than on this object. GetFullData looks it up by the task's HexID.
    ''' </summary>
    Friend Property MinutesRawDataCache As Dictionary(Of String, DataTable)
        Get
            Return _Task.MinutesRawDataCache
        End Get
        Set(value As Dictionary(Of String, DataTable))
            _Task.MinutesRawDataCache = value
        End Set
    End Property

    Private ReadOnly Property MinutesColumnMappings As List(Of IColumnMapping)
        Get
            Return Me.Task.Wbs.Version.Estimate.MinutesColumnMappings
        End Get
    End Property

    Public Sub New(task As Task, underlyingEstimate As QDAPI.Estimate, apiEstimate As QDVEstimate)
        ' Only the task is checked. The two estimate arguments are stored as given.
        If task Is Nothing Then
            Throw New ArgumentNullException(NameOf(task))
        End If
        _Task = task
        Me.underlyingEstimate = underlyingEstimate
        Me.apiEstimate = apiEstimate
    End Sub

    ''' <summary>
    ''' Clears user entered values from a single row. 
    ''' </summary>
    ''' <param name="LineNumber"></param>
    Public Sub ClearRowValues(ByVal LineNumber As Integer) Implements IMinute.ClearRowValues
        ' Uses the non-throwing check, so a version that cannot be edited only sets the global
        ' message and returns.
        If Not Wbs.EnsureEstimateVersionIsEditableNoException(Task.Wbs.Version) Then
            SetGlobalErrorMessageIfEmpty(NameOf(ClearRowValues), "The estimate version is not editable. Editable version must be the current (active) one and not frozen.", -1)
            Return
        End If

        ' Rows 1 to 9999 are accepted. Clearing also needs the estimate form interface and fails
        ' with a message when it is absent.
        If LineNumber < 1 OrElse LineNumber > 9999 Then
            SetGlobalErrorMessageIfEmpty(NameOf(ClearRowValues), My.Resources.Resources.CannotClearRowValues, -1)
        ElseIf IsNothing(underlyingEstimate._InterfaceFrmEstimate) Then
            SetGlobalErrorMessageIfEmpty(NameOf(ClearRowValues), My.Resources.Resources.ClearRowValuesMustBeCalledFromMacros, -1)
        Else
            Try
                underlyingEstimate.ClearAllDataOnRow(Task.HexID, LineNumber)
                ClearFullDataCache()
            Catch ex As Exception
                SetGlobalErrorMessageIfEmpty(NameOf(ClearRowValues), My.Resources.Resources.CannotClearRowValuesFromMacro & ControlChars.NewLine & ControlChars.NewLine & ex.Message, -1)
            End Try
        End If
    End Sub

    Public Sub DeleteRow(RowToDeleteFrom As Integer, Optional NumberOfRows As Integer = 1, Optional RecalcTask As Boolean = True) Implements IMinute.DeleteRow
        ' Throws when the version cannot be edited, unlike ClearRowValues, which only sets a
        ' message.
        Wbs.EnsureEstimateVersionIsEditable(Task.Wbs.Version)

        Try
            underlyingEstimate.DeleteRowsFromDetail(Task.HexID, RowToDeleteFrom, NumberOfRows, RecalcTask)
            ClearFullDataCache()
        Catch ex As Exception
            ' Failures are reported twice: once as the global message and once as a
            ' QdvApiException with this number.
            Const errorNumber = 37
            Dim msg As String = $"Cannot delete rows from minute!{ControlChars.NewLine}{ex.Message}"
            SetGlobalErrorMessageIfEmpty(NameOf(DeleteRow), msg, -1)
            Throw New QdvApiException(msg, errorNumber, ex)
        End Try
    End Sub

    Public Sub InsertRows(RowToInsertAfter As Integer, Optional NumberOfRows As Integer = 1) Implements IMinute.InsertRows
        Wbs.EnsureEstimateVersionIsEditable(Task.Wbs.Version)

        Try
            ' New rows go inline after RowToInsertAfter as plain line rows.
            underlyingEstimate.InsertRowsIntoDetail(Task.HexID, RowToInsertAfter, NumberOfRows, QDAPI.Estimate.InsertRowMode.Inline, QDAPI.Common.RowType.Line)
            ClearFullDataCache()
        Catch ex As Exception
            Const errorNumber = 36
            Dim msg As String = $"Cannot insert rows into minute!{ControlChars.NewLine}{ex.Message}"
            SetGlobalErrorMessageIfEmpty(NameOf(InsertRows), msg, -1)
            Throw New QdvApiException(msg, errorNumber, ex)
        End Try
    End Sub

    Public Sub InsertSetAtRow(pathNumber As Integer, databaseName As String, lineNumber As Integer, setReference As String, setQuantity As Double) Implements IMinute.InsertSetAtRow
        Wbs.EnsureEstimateVersionIsEditable(Task.Wbs.Version)
        Try
            underlyingEstimate._InterfaceFrmEstimate.InsertSetAtRow(pathNumber, databaseName, _Task.HexID, lineNumber, setReference, setQuantity)
            ClearFullDataCache()
        Catch ex As Exception
            ' InsertSetAtRow goes through the estimate form interface, which ClearRowValues treats
            ' as present only when called from macros.
            Const ErrorNumber = 10950
            Dim msg As String = $"Cannot insert set into minute!{ControlChars.NewLine}{ex.Message}"
            SetGlobalErrorMessageIfEmpty(NameOf(InsertSetAtRow), msg, -1)
            Throw New QdvApiException(msg, ErrorNumber, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Update existing Minute in the task. It replace the value in the field given and the values of other columns in the row remains the same.
    ''' </summary>
    ''' <param name="LineNr"> Row Number</param>
    ''' <param name="ColumnNamesWithValues">Dictionary with keys for COlumn names and values for needed to be updated.</param>
    Public Sub SetFieldValue(ByVal LineNr As Integer, ByVal ColumnNamesWithValues As Dictionary(Of String, Object)) Implements IMinute.SetFieldValue
        Wbs.EnsureEstimateVersionIsEditable(Task.Wbs.Version)
        Dim errorNumber As Integer = ErrorIDs.CannotWriteToField
        Try
            ' The TaskInGantt key is matched case-sensitively here, while the single-field
            ' overload ignores case. The value type is recognised by the end of its type name.
            If ColumnNamesWithValues.ContainsKey("TaskInGantt") AndAlso ColumnNamesWithValues("TaskInGantt").GetType.ToString.EndsWith("GanttTasksAssignation") Then
                ' The dictionary is rebuilt so the caller's GanttTasksAssignation value is swapped
                ' for a GanttImage without touching the caller's dictionary.
                Dim tmp As New Dictionary(Of String, Object)
                For Each kvp In ColumnNamesWithValues
                    If kvp.Key = "TaskInGantt" Then
                        Dim GI As QDAPI.GanttImage = Converter.ConvertGanttTasksAssignationIntoGanttImage(TryCast(kvp.Value, QDVAPIFunctions.GanttTasksAssignation))
                        tmp.Add(kvp.Key, GI)
                    Else
                        tmp.Add(kvp.Key, kvp.Value)
                    End If
                Next

                AdjustFieldCommentsIfNeeded(LineNr, tmp)
                Dim updatedGI As Boolean = False
                underlyingEstimate.WriteRowInfo(tmp, Task.HexID, LineNr, False, True, True, True, False, updatedGI, True, False)
                ClearFullDataCache()
                ' The count includes a NewFreeTextField entry that AdjustFieldCommentsIfNeeded may
                ' have added. Two fields passed in can therefore count as 3.
                apiEstimate._CounterFieldsChanged += tmp.Count
            Else
                ' The caller's dictionary is copied because AdjustFieldCommentsIfNeeded may add
                ' NewFreeTextField to it.
                ColumnNamesWithValues = New Dictionary(Of String, Object)(ColumnNamesWithValues)
                AdjustFieldCommentsIfNeeded(LineNr, ColumnNamesWithValues)
                Dim updatedGI As Boolean = False
                underlyingEstimate.WriteRowInfo(ColumnNamesWithValues, Task.HexID, LineNr, False, True, True, True, False, updatedGI, True, False)
                ClearFullDataCache()
                apiEstimate._CounterFieldsChanged += ColumnNamesWithValues.Count
            End If
        Catch ex As Exception
            ' Error 30035 is swallowed: nothing is written, no message is set and nothing is
            ' thrown.
            If TypeOf ex Is QDAPI.QDAPIException AndAlso DirectCast(ex, QDAPI.QDAPIException).ErrorNumber = 30035 Then
                'do nothing, this is a read-only database
            Else
                Dim msg As String = $"{My.Resources.Resources.ErrorWrittingDictionary}{ControlChars.NewLine}{ex.Message}"
                SetGlobalErrorMessageIfEmpty(NameOf(SetFieldValue), msg, -1)
                Throw New QdvApiException(msg, errorNumber, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Update existing Minute in the task. It replace the value in the field given and the values of other columns in the row remains the same.
    ''' </summary>
    ''' <param name="LineNr">Row Number</param>
    ''' <param name="ColumnName">Column Name</param>
    ''' <param name="NewValue">new value of the minute field</param>
    Public Sub SetFieldValue(ByVal LineNr As Integer, ByVal ColumnName As String, ByVal NewValue As Object) Implements IMinute.SetFieldValue
        If Not Wbs.EnsureEstimateVersionIsEditableNoException(Task.Wbs.Version) Then
            SetGlobalErrorMessageIfEmpty(NameOf(SetFieldValue), "The estimate version is not editable. Editable version must be the current (active) one and not frozen.", -1)
            Return
        End If

        Try
            If ColumnName.ToLower = "taskingantt".ToLower AndAlso NewValue.GetType.ToString.EndsWith("GanttTasksAssignation") Then
                Dim Assignation As QDAPI.GanttImage = Converter.ConvertGanttTasksAssignationIntoGanttImage(TryCast(NewValue, QDVAPIFunctions.GanttTasksAssignation))
                Dim dic As New Dictionary(Of String, Object)
                dic.Add(ColumnName, Assignation)
                AdjustFieldCommentsIfNeeded(LineNr, dic)
                Dim updatedGI As Boolean = False
                underlyingEstimate.WriteRowInfo(dic, Task.HexID, LineNr, False, True, True, True, False, updatedGI, True, False)
                apiEstimate._CounterFieldsChanged += 1
            Else
                Dim dic As New Dictionary(Of String, Object)
                dic.Add(ColumnName, NewValue)

                ' "RETURNMESSAGE" asks GetMinuteFieldValueInternal to return a failure in
                ' ErrorMessage instead of raising a global message. It comes back empty on
                ' success.
                Dim ErrorMessage As String = "RETURNMESSAGE"
                Dim OldValue As Object = GetMinuteFieldValueInternal(LineNr, ColumnName, ErrorMessage)
                If ErrorMessage = "" Then
                    ' The write is skipped when the stored value already equals the new one.
                    ' Equals is type-sensitive, so a stored Double 5 and an Integer 5 are not
                    ' equal and still get written. The counter goes up either way.
                    If Not OldValue.Equals(NewValue) Then
                        AdjustFieldCommentsIfNeeded(LineNr, dic)
                        Dim updatedGI As Boolean = False
                        underlyingEstimate.WriteRowInfo(dic, Task.HexID, LineNr, False, True, True, True, False, updatedGI, True, False)
                        ClearFullDataCache()
                    End If
                    apiEstimate._CounterFieldsChanged += 1
                Else
                    SetGlobalErrorMessageIfEmpty(NameOf(SetFieldValue), $"{My.Resources.Resources.ErrorWrittingToField} {ErrorMessage}", -1)
                End If
            End If
        Catch ex As Exception
            ' Unlike the dictionary overload, failures here only set the global message and never
            ' throw.
            If TypeOf ex Is QDAPI.QDAPIException AndAlso DirectCast(ex, QDAPI.QDAPIException).ErrorNumber = 30035 Then
                'do nothing, this is a read-only database
            Else
                SetGlobalErrorMessageIfEmpty(NameOf(SetFieldValue), $"{My.Resources.Resources.ErrorWrittingToField} {ColumnName}{ControlChars.NewLine}{ex.Message}", -1)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the formula comments stored in NewFreeTextField in step with the fields about to be
    ''' written. It returns True when the comments changed, and the fieldsToWrite dictionary is
    ''' modified in place.
    ''' </summary>
    Private Function AdjustFieldCommentsIfNeeded(lineNr As Integer, fieldsToWrite As Dictionary(Of String, Object)) As Boolean
        Dim freeText As String = Nothing

        Dim obj As Object = Nothing
        If fieldsToWrite.TryGetValue("NewFreeTextField", obj) AndAlso Not obj Is Nothing Then
            freeText = obj.ToString
        End If
        ' The free text is taken from the fields being written when given, else from the stored
        ' row. That way a write that replaces NewFreeTextField is merged instead of being read
        ' back stale.
        If freeText Is Nothing Then
            obj = GetFieldValue(lineNr, "NewFreeTextField")
            If Not obj Is Nothing Then
                freeText = obj.ToString
            End If
        End If
        Dim comments As New QDAPI.Comments
        If Not String.IsNullOrEmpty(freeText) Then
            comments = QDAPI.Comments.DeSerialize(freeText)
        End If

        For Each field As String In fieldsToWrite.Keys
            If field <> "NewFreeTextField" Then
                Dim formula As String = ""
                Dim value As String = ""
                obj = fieldsToWrite.Item(field)
                If Not obj Is Nothing Then
                    value = obj.ToString
                End If
                ' A value starting with "=" is a formula and keeps its "=". When
                ' mustHandleFormulaOnQuantity is set, FORMULA_FOR_QUANTITY is always treated as a
                ' formula, is trimmed, and loses one leading "=". So " =A1*2 " is stored as
                ' "A1*2".
                If value.StartsWith("=") OrElse (underlyingEstimate.mustHandleFormulaOnQuantity AndAlso field = "FORMULA_FOR_QUANTITY") Then
                    formula = value
                    If underlyingEstimate.mustHandleFormulaOnQuantity AndAlso field = "FORMULA_FOR_QUANTITY" Then
                        formula = formula.Trim
                        If formula.StartsWith("=") Then
                            formula = formula.Substring(1)
                        End If
                    End If
                End If
                If formula <> "" Then
                    comments.AddFormula(field, formula)
                ElseIf Not String.IsNullOrEmpty(freeText) Then
                    comments.RemoveFormula(field)
                End If
            End If
        Next

        ' NewFreeTextField is added to the caller's dictionary only when the comments changed.
        ' Callers that count dictionary entries therefore see one extra entry in that case.
        If comments.IsChanged Then
            fieldsToWrite("NewFreeTextField") = comments.Serialize
        End If
        Return comments.IsChanged
    End Function

    ''' <summary>
    ''' Gets the Blob value from the specified column and row number.
    ''' </summary>
    ''' <param name="rowNr">Row number from 1 to n.</param>
    ''' <param name="columnName">Column name.</param>
    ''' <returns>The Blob value as byte array.</returns>
    Public Function GetBlob(rowNr As Integer, columnName As String, Optional ByRef fileName As String = "") As Byte() Implements IMinute.GetBlob
        Try
            Dim setImage As Object
            Dim hold = underlyingEstimate.ProgressStatement
            ' Only the read is done under the task's version. The conversion below runs after
            ' ProgressStatement has been restored.
            Try
                underlyingEstimate.ProgressStatement = Task.Wbs.Version.Version
                setImage = underlyingEstimate.GetRowInfoBlob(Task.HexID, rowNr, columnName)
            Finally
                underlyingEstimate.ProgressStatement = hold
            End Try
            ' A missing blob or one that is not a byte array returns Nothing and clears fileName,
            ' without raising an error.
            If Not IsNothing(setImage) Then
                If TypeOf (setImage) Is Byte() Then
                    ' The three embedded columns are stored raw. Any other blob column is
                    ' compressed and carries a file name, which mirrors StoreBlob. Column names
                    ' are matched case-insensitively.
                    Select Case columnName.ToLower
                        Case "EmbeddedExcel".ToLower, "EmbeddedWord".ToLower, "SetImage".ToLower
                            fileName = ""
                            Return DirectCast(setImage, Byte())
                        Case Else
                            fileName = underlyingEstimate.MyAPI.GetFileNameFromZippedByteArray(DirectCast(setImage, Byte()))
                            Return underlyingEstimate.MyAPI.InflateByteArray(DirectCast(setImage, Byte()))
                    End Select
                Else
                    fileName = ""
                    Return Nothing
                End If
            Else
                fileName = ""
                Return Nothing
            End If
        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty(NameOf(GetBlob), $"{My.Resources.Resources.ErrorReadingField} {columnName}{ControlChars.NewLine}{ex.Message}", -1)
            Throw New QdvApiException($"{My.Resources.Resources.ErrorReadingField} {columnName}", 10, ex)
        End Try
    End Function

    ''' <summary>
    ''' Gets the Type of Set Image in the field. 
    ''' </summary>
    ''' <param name="rowNr">The line to get the value from. The first line is 1.</param>
    ''' <returns>The SetImageType of the field or None if it is missing.</returns>
    Public Function GetTypeOfSetImage(rowNr As Integer) As SetImageManagement.SetImageType Implements IMinute.GetTypeOfSetImage
        Try
            Dim setImage As Object
            Dim hold = underlyingEstimate.ProgressStatement
            Try
                underlyingEstimate.ProgressStatement = Task.Wbs.Version.Version
                setImage = underlyingEstimate.GetRowInfoBlob(Task.HexID, rowNr, "SetImage")
                If IsNothing(setImage) Then
                    Return SetImageManagement.SetImageType.None
                Else
                    Dim setImageAsByteArray = DirectCast(setImage, Byte())
                    ' A blob shorter than four bytes counts as None. Otherwise the first four
                    ' bytes are compared with a fixed signature. A match is a set image and any
                    ' other content counts as FromOldDatabase. The checks use And rather than
                    ' AndAlso, which is only valid because the length check comes first.
                    If setImageAsByteArray.Length < 4 Then
                        Return SetImageManagement.SetImageType.None
                    ElseIf setImageAsByteArray(0) = &H50 And setImageAsByteArray(1) = &H4B And setImageAsByteArray(2) = &H3 And setImageAsByteArray(3) = &H4 Then
                        Return SetImageManagement.SetImageType.SetImage
                    Else
                        Return SetImageManagement.SetImageType.FromOldDatabase
                    End If
                End If
            Finally
                underlyingEstimate.ProgressStatement = hold
            End Try
        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty(NameOf(GetTypeOfSetImage), $"{My.Resources.Resources.ErrorReadingField} SetImage{ControlChars.NewLine}{ex.Message}", -1)
            Throw New QdvApiException($"{My.Resources.Resources.ErrorReadingField} SetImage", 10, ex)
        End Try
    End Function

    Public Function GetSetImageAsObject(rowNr As Integer) As SetImageManagement.InputFieldsFromSetImage Implements IMinute.GetSetImageAsObject
        Try
            Dim hold = underlyingEstimate.ProgressStatement
            Try
                underlyingEstimate.ProgressStatement = Task.Wbs.Version.Version
                ' A parse that returns Nothing throws 10970. The outer Catch then raises the same
                ' number again, wrapping the first exception.
                Dim setImage As SetImageManagement.InputFieldsFromSetImage = QDAPI.Estimate.GetInputFieldsInUserApiFormatFromBlob(underlyingEstimate.GetRowInfoBlob(Task.HexID, rowNr, "SetImage"))
                If Not IsNothing(setImage) Then
                    Return setImage
                Else
                    SetGlobalErrorMessageIfEmpty("GetSetImageAsListOfInput", $"{My.Resources.Resources.ErrorReadingField} SetImage", -1)
                    Throw New QdvApiException($"{My.Resources.Resources.CannotParseDataFromSetImage} SetImage", ErrorIDs.CannotParseDataFromSetImage)
                End If
            Finally
                underlyingEstimate.ProgressStatement = hold
            End Try
        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty("GetSetImageAsListOfInput", $"{My.Resources.Resources.ErrorReadingField} SetImage{ControlChars.NewLine}{ex.Message}", -1)
            Throw New QdvApiException($"{My.Resources.Resources.CannotParseDataFromSetImage} SetImage", ErrorIDs.CannotParseDataFromSetImage, ex)
        End Try
    End Function

    Public Function GetSetImageAsWorkbook(rowNr As Integer) As SpreadsheetGear.IWorkbook Implements IMinute.GetSetImageAsWorkbook
        Try
            Dim setImage As Object
            Dim hold = underlyingEstimate.ProgressStatement
            Try
                underlyingEstimate.ProgressStatement = Task.Wbs.Version.Version
                setImage = underlyingEstimate.GetRowInfoBlob(Task.HexID, rowNr, "SetImage")
            Finally
                underlyingEstimate.ProgressStatement = hold
            End Try
            If Not IsNothing(setImage) Then
                If TypeOf (setImage) Is Byte() Then
                    ' The stored set image is compressed, so it is inflated before SpreadsheetGear
                    ' opens it from memory.
                    Dim fucompressed As Byte() = underlyingEstimate.MyAPI.InflateByteArray(DirectCast(setImage, Byte()))
                    Return SpreadsheetGear.Factory.GetWorkbookSet().Workbooks.OpenFromMemory(fucompressed)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty(NameOf(GetSetImageAsWorkbook), $"{My.Resources.Resources.ErrorReadingField} SetImage{ControlChars.NewLine}{ex.Message}", -1)
            Throw New QdvApiException($"{My.Resources.Resources.ErrorReadingField} SetImage", 10, ex)
        End Try
    End Function

    Public Sub StoreSetImageAsObject(row As Integer, inputFields As SetImageManagement.InputFieldsFromSetImage) Implements IMinute.StoreSetImageAsObject
        Dim blob As Byte() = QDAPI.Estimate.GetBlobFromInputFieldsInUserApiFormat(inputFields)
        StoreBlob(row, "SetImage", blob, "")
    End Sub

    ''' <summary>
    ''' Stores the given value into the specified Blob field in given row.
    ''' </summary>
    ''' <param name="rowNr">Row number from 1 to n.</param>
    ''' <param name="columnName">Column name.</param>
    ''' <param name="blob">The value to be stored.</param>
    Public Sub StoreBlob(rowNr As Integer, columnName As String, blob As Byte(), Optional fileName As String = "") Implements IMinute.StoreBlob
        Wbs.EnsureEstimateVersionIsEditable(Task.Wbs.Version)

        Dim fields As New Dictionary(Of String, Object)
        Try
            ' Must stay in step with GetBlob. The three embedded columns are written as given, and
            ' any other column is compressed under a fixed entry name. The file name is written
            ' into the compressed blob only when it is not empty.
            Select Case columnName.ToLower
                Case "EmbeddedExcel".ToLower, "EmbeddedWord".ToLower, "SetImage".ToLower
                    fields.Add(columnName, blob)
                    underlyingEstimate.WriteRowInfo(fields, Task.HexID, rowNr, False, True, True, False, False, False, False, False)
                Case Else
                    Dim originalBlob As Byte() = underlyingEstimate.MyAPI.CompressByteArray(blob, "MyName")
                    If fileName <> "" Then
                        underlyingEstimate.MyAPI.WriteFileNameInBlob(originalBlob, fileName)
                    End If
                    fields.Add(columnName, originalBlob)
                    underlyingEstimate.WriteRowInfo(fields, Task.HexID, rowNr, False, True, True, False, False, False, False, False)
            End Select
        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty(NameOf(StoreBlob), $"{My.Resources.Resources.ErrorWrittingToField} {columnName}{ControlChars.NewLine}{ex.Message}", -1)
            Throw New QdvApiException($"{My.Resources.Resources.ErrorWrittingToField} {columnName}", 17, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Updates values on minutes which comply with the given where condition
    ''' </summary>
    ''' <param name="UpdateColumnName">Updated column name</param>
    ''' <param name="NewValue">New value for the column</param>
    ''' <param name="WhereColumnName">Where column name</param>
    ''' <param name="WhereValue">Where value</param>
    ''' <param name="WhereType">Where condition type</param>
    ''' <param name="WhereIsCaseSensitive">Where case sensitive on string values</param>
    Public Function UpdateValuesConditionally(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As WhereConditionType, WhereIsCaseSensitive As Boolean) As Boolean Implements IMinute.UpdateValuesConditionally
        ' Returns False rather than throwing when the version cannot be edited.
        If Not Wbs.EnsureEstimateVersionIsEditableNoException(Task.Wbs.Version) Then
            SetGlobalErrorMessageIfEmpty(NameOf(UpdateValuesConditionally), "The estimate version is not editable. Editable version must be the current (active) one and not frozen.", -1)
            Return False
        End If

        ' Rows are selected from the loaded table, which is loaded only if it is not already held.
        ' Writes through this minute drop it, so it is then read again.
        If MinuteTbl Is Nothing Then
            GetFullData()
        End If
        ' If no table can be built or it has no rows, nothing is written and the result is still
        ' True.
        If Not MinuteTbl Is Nothing AndAlso MinuteTbl.Rows.Count > 0 Then
            Dim minutesToUpdate As IEnumerable(Of TmpMinute) = Nothing
            ' The where condition is chosen from the runtime type of WhereValue. Any type other
            ' than string, char or date is compared as Double.
            Dim WhereColumnIdx As Integer = MinuteTbl.Columns.IndexOf(WhereColumnName)
            Select Case WhereType
                Case WhereConditionType.Equal
                    ' Evaluate where condition throw value type
                    Select Case Type.GetTypeCode(WhereValue.GetType)
                        Case TypeCode.Empty, TypeCode.Char, TypeCode.String
                            If Not WhereIsCaseSensitive Then
                                ' The first column of the table is taken as the row's line number.
                                minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of String)(WhereColumnIdx).ToLower.Equals(WhereValue.ToString.ToLower) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                            Else
                                minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of String)(WhereColumnIdx).Equals(WhereValue.ToString) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                            End If
                        Case TypeCode.DateTime
                            minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of Date)(WhereColumnIdx) = CDate(WhereValue) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                        Case Else
                            minutesToUpdate = (From tbl In MinuteTbl Where WhereColumnIdx > -1 AndAlso Not tbl.IsNull(WhereColumnIdx) AndAlso tbl.Field(Of Double)(WhereColumnIdx) = CDbl(WhereValue) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                    End Select

                Case WhereConditionType.NotEqual
                    ' Evaluate where condition throw value type
                    Select Case Type.GetTypeCode(WhereValue.GetType)
                        Case TypeCode.Empty, TypeCode.Char, TypeCode.String
                            If Not WhereIsCaseSensitive Then
                                minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of String)(WhereColumnIdx).ToLower <> WhereValue.ToString.ToLower Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                            Else
                                minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of String)(WhereColumnIdx) <> WhereValue.ToString Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                            End If
                        Case TypeCode.DateTime
                            minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of Date)(WhereColumnIdx) <> CDate(WhereValue) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                        Case Else
                            minutesToUpdate = (From tbl In MinuteTbl Where WhereColumnIdx > -1 AndAlso Not tbl.IsNull(WhereColumnIdx) AndAlso tbl.Field(Of Double)(WhereColumnIdx) <> CDbl(WhereValue) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                    End Select

                Case WhereConditionType.Contains
                    Select Case Type.GetTypeCode(WhereValue.GetType)
                        Case TypeCode.Empty, TypeCode.Char, TypeCode.String
                            If Not WhereIsCaseSensitive Then
                                minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of String)(WhereColumnIdx).ToLower().Contains(WhereValue.ToString.ToLower) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                            Else
                                minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of String)(WhereColumnIdx).Contains(WhereValue.ToString) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                            End If
                        Case TypeCode.DateTime
                            ' For dates and numbers, Contains compares by equality. So do
                            ' StartsWith and EndsWith below.
                            minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of Date)(WhereColumnIdx) = CDate(WhereValue) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                        Case Else
                            minutesToUpdate = (From tbl In MinuteTbl Where WhereColumnIdx > -1 AndAlso Not tbl.IsNull(WhereColumnIdx) AndAlso tbl.Field(Of Double)(WhereColumnIdx) = CDbl(WhereValue) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                    End Select

                Case WhereConditionType.StartsWith
                    Select Case Type.GetTypeCode(WhereValue.GetType)
                        Case TypeCode.Empty, TypeCode.Char, TypeCode.String
                            If Not WhereIsCaseSensitive Then
                                minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of String)(WhereColumnIdx).ToLower.StartsWith(WhereValue.ToString.ToLower) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                            Else
                                minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of String)(WhereColumnIdx).StartsWith(WhereValue.ToString) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                            End If
                        Case TypeCode.DateTime
                            minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of Date)(WhereColumnIdx) = CDate(WhereValue) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                        Case Else
                            minutesToUpdate = (From tbl In MinuteTbl Where WhereColumnIdx > -1 AndAlso Not tbl.IsNull(WhereColumnIdx) AndAlso tbl.Field(Of Double)(WhereColumnIdx) = CDbl(WhereValue) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                    End Select

                Case WhereConditionType.EndsWith
                    Select Case Type.GetTypeCode(WhereValue.GetType)
                        Case TypeCode.Empty, TypeCode.Char, TypeCode.String
                            If Not WhereIsCaseSensitive Then
                                minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of String)(WhereColumnIdx).ToLower.EndsWith(WhereValue.ToString.ToLower) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                            Else
                                minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of String)(WhereColumnIdx).EndsWith(WhereValue.ToString) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                            End If
                        Case TypeCode.DateTime
                            minutesToUpdate = (From tbl In MinuteTbl Where tbl.Field(Of Date)(WhereColumnIdx) = CDate(WhereValue) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                        Case Else
                            minutesToUpdate = (From tbl In MinuteTbl Where WhereColumnIdx > -1 AndAlso Not tbl.IsNull(WhereColumnIdx) AndAlso tbl.Field(Of Double)(WhereColumnIdx) = CDbl(WhereValue) Select New TmpMinute With {.LineNr = tbl(0)}).ToList()
                    End Select
            End Select

            Dim message As String = ""
            Dim count As Integer = 0
            ' Rows are written one at a time. The first non-empty message from WriteRowInfo stops
            ' the loop and returns False, and rows already written stay written. The counter is
            ' raised before the message is checked.
            For count = 0 To minutesToUpdate.Count - 1
                Dim Line As Integer = CInt(minutesToUpdate.ElementAtOrDefault(count).LineNr)

                Dim dic As New Dictionary(Of String, Object)
                dic.Add(UpdateColumnName, NewValue)

                AdjustFieldCommentsIfNeeded(Line, dic)
                message = underlyingEstimate.WriteRowInfo(dic, Task.HexID, Line, False, True, True, True, False, False, True, False)
                apiEstimate._CounterFieldsChanged += 1
                If Not String.IsNullOrEmpty(message) Then
                    SetGlobalErrorMessageIfEmpty("UpdateMinuteValueConditionally", message, -1)
                    ClearFullDataCache()
                    Return False
                End If
            Next
            ClearFullDataCache()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Updates minutes in the database. It copies the values from the original data. You can use joins to retrieve data from more then one database and use different redentifiers.
    ''' </summary>
    ''' <param name="FromRow">First row to update.</param>
    ''' <param name="ToRow">Last row to update</param>
    ''' <param name="FieldsToBeUpdated">Names and Mnemonics of fields that have to be updated</param>
    ''' <param name="CheckFields">Name and Mnemonics of fields to be check if exists in original databases</param>
    ''' <param name="RestrictToDatabases">List to restrict updates on only from the databases in the colection, if nothing all the databases are allowed.</param>
    Public Sub UpdateRowsFromDatabases(FromRow As Integer, ToRow As Integer, FieldsToBeUpdated As List(Of String), Optional CheckFields As List(Of String) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing) Implements IMinute.UpdateRowsFromDatabases
        Wbs.EnsureEstimateVersionIsEditable(Task.Wbs.Version)

        Try
            Dim FieldsForUpdateDic As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
            For Each Field As String In FieldsToBeUpdated
                FieldsForUpdateDic.Add(Field, Nothing)
            Next

            ' Flags for UpdateRows, one bit per field: 1 Reference, 2 Description, 4 Family, 8
            ' Manufacturer, 16 UserDefinedField. With CheckFields Nothing the value is 30, so
            ' Reference is the only bit left out.
            Dim ValueForKeepInMinutes As Integer = 2 + 4 + 8 + 16
            ' 1 'Reference
            ' 2 'Description
            ' 4 'Family
            ' 8 'Manufacturer
            '16 'User Defined Field

            If Not CheckFields Is Nothing Then
                ' A CheckFields list, even an empty one, starts from all five bits (31), and each
                ' field named in it takes its bit off. For example {"Reference", "Family"} gives
                ' 31 - 1 - 4 = 26. Names match case-insensitively, and unknown names change
                ' nothing.
                ValueForKeepInMinutes += 1
                For Each FieldName As String In CheckFields
                    Select Case FieldName.ToUpper
                        Case "Reference".ToUpper
                            ValueForKeepInMinutes -= 1
                        Case "Description".ToUpper
                            ValueForKeepInMinutes -= 2
                        Case "Family".ToUpper
                            ValueForKeepInMinutes -= 4
                        Case "Manufacturer".ToUpper
                            ValueForKeepInMinutes -= 8
                        Case "UserDefinedField".ToUpper
                            ValueForKeepInMinutes -= 16
                    End Select
                Next
            End If
            underlyingEstimate.UpdateRows(Task.HexID, FromRow, ToRow, FieldsForUpdateDic, ValueForKeepInMinutes, Nothing, Nothing, 0, "", Nothing, RestrictToDatabases)
            ClearFullDataCache()
        Catch ex As Exception
            Const errorNumber = 167
            Dim msg As String = $"Cannot update rows from databases!{ControlChars.NewLine}{ex.Message}"
            SetGlobalErrorMessageIfEmpty(NameOf(UpdateRowsFromDatabases), msg, -1)
            Throw New QdvApiException(msg, errorNumber, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the values of the fields in the given rows, including the original ones.
    ''' </summary>
    ''' <param name="FromRow">Row number from 1 to n.</param>
    ''' <param name="ToRow">Row number greater than "FromRow".</param>
    ''' <param name="ColumnNames">List containing all the column names which need to be retrieved.</param>
    ''' <param name="CollapsedSets">True if set is collapsed.</param>
    ''' <returns>The field values as a Dictionary. The key is the ColumnName, the value is a Dictionary with the original value as key and a Dictionary with keys; RowNumber, and values.</returns>
    ''' <remarks>It also works in case an database is linked and I have to get data from different calals in the database that is linked.</remarks>
    Public Function GetFieldsValues(ByVal FromRow As Integer, ByVal ToRow As Integer, ByVal ColumnNames As List(Of String), Optional CollapsedSets As Boolean = False) As Dictionary(Of String, Dictionary(Of Integer, Object)) Implements IMinute.GetFieldsValues
        Dim ColumnValues As Dictionary(Of String, Dictionary(Of Integer, Object)) = New Dictionary(Of String, Dictionary(Of Integer, Object))

        ' Names are trimmed before duplicates are removed, and blank names are skipped. If no names are
        ' left, error 11 is thrown.
        For Each ColumnName As String In ColumnNames.Select(Function(c) c.Trim).Distinct
            If ColumnName.Trim = "" Then Continue For
            ColumnValues.Add(ColumnName.Trim, Nothing)
        Next

        If ColumnValues.Count > 0 Then
            Dim hold = underlyingEstimate.ProgressStatement
            Try
                underlyingEstimate.ProgressStatement = Task.Wbs.Version.Version
                ' GetRowInfo fills the values of ColumnValues in place, keyed by row number.
                underlyingEstimate.GetRowInfo(Task.HexID, FromRow, ToRow, ColumnValues, CollapsedSets, False, True, True)
            Catch ex As Exception
                Const ErrorNumber = 10
                ' The cause is kept as the inner exception. The message comes from PostError with
                ' the start row and the task ID.
                Throw New QdvApiException(PostError("GetMinuteFieldsValues", ErrorNumber, FromRow.ToString, Task.HexID, "", "", ""), ErrorNumber, ex)
            Finally
                underlyingEstimate.ProgressStatement = hold
            End Try
        Else
            Const errorNumber = 11
            Throw New QdvApiException(PostError("GetMinuteFieldsValues", errorNumber, "", "", "", "", ""), errorNumber)
        End If

        Return ColumnValues
    End Function

    ''' <summary>
    ''' Gets the value from the given field. The values are generally formatted according to the current regional settings of the client machine.
    ''' </summary>
    ''' <param name="LineNr">The line to get the value from. The first line is 1.</param>
    ''' <param name="ColumnName">The name of the column to get the value from.</param>
    ''' <returns>The value of the field. Only native .NET types can be returned (Integer,  Double, String, ...).</returns>
    Public Function GetFieldValue(ByVal LineNr As Integer, ByVal ColumnName As String) As Object Implements IMinute.GetFieldValue
        Dim ErrorMessage As String = ""
        Return GetMinuteFieldValueInternal(LineNr, ColumnName, ErrorMessage)
    End Function

    ''' <summary>
    ''' Gets the DataTable containing all the rows together. 
    ''' </summary>
    ''' <returns>The DataTable including all the mappings.</returns>
    Public Function GetFullData() As DataTable Implements IMinute.GetFullData

        ' A table already in the task's shared cache, keyed by HexID, takes precedence. A freshly
        ' loaded table is kept only in MinuteTbl and is not added to that cache.
        If Not IsNothing(MinutesRawDataCache) AndAlso MinutesRawDataCache.ContainsKey(Task.HexID) Then
            MinuteTbl = MinutesRawDataCache(Task.HexID)
            Return MinuteTbl
        End If

        Try
            Dim sErrorDescription As String = ""
            ' The error text is dropped here. A task with no rows therefore returns Nothing with
            ' no message.
            MinuteTbl = GetDataForMinutes(MinutesColumnMappings.ToArray(), sErrorDescription)
        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty(NameOf(GetFullData), $"{ex.Message}", -1)
            Return Nothing
        End Try

        Return MinuteTbl
    End Function
    ''' <summary>
    ''' Called after writes, so the next read reloads this minute, also when its branch was
    ''' preloaded.
    ''' </summary>
    Friend Sub ClearFullDataCache()
        MinuteTbl = Nothing
        If MinutesRawDataCache IsNot Nothing Then MinutesRawDataCache.Remove(Task.HexID)
    End Sub

    ''' <summary>
    ''' Retrieves the assignation of tasks in the Gantt
    ''' </summary>
    ''' <param name="LineNr">Line from where to get the tasks assignation</param>
    ''' <returns>Task assignation</returns>
    Public Function GetMultipleTaskInGanttAssignation(LineNr As Integer) As IGanttTasksAssignation Implements IMinute.GetMultipleTaskInGanttAssignation
        Dim result As IGanttTasksAssignation = Nothing
        Dim FromCache As Dictionary(Of String, Dictionary(Of Integer, Object)) = New Dictionary(Of String, Dictionary(Of Integer, Object))
        FromCache.Add("TaskInGantt", Nothing)
        Try
            result = Converter.ConvertGanttImageIntoGanttTasksAssignation(underlyingEstimate.GetRowInfoGantt(Task.HexID, LineNr))
        Catch ex As Exception
            Const errorNumber = 10
            Throw New QdvApiException(PostError(NameOf(GetMultipleTaskInGanttAssignation), errorNumber, LineNr.ToString, Task.HexID, "", "", ""), errorNumber, ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Gets the number of the rows inside a particular task, if zero then the task is empty.
    ''' </summary>
    Public Function GetRowsCount() As Integer Implements IMinute.GetRowsCount
        ' Returns -1 when no table could be built, which includes a task whose GetRowInfo reports
        ' no rows. A table with no rows returns 0.
        If MinuteTbl Is Nothing Then
            GetFullData()
        End If
        If IsNothing(MinuteTbl) Then
            Return -1
        Else
            Return MinuteTbl.Rows.Count
        End If
    End Function

    ''' <summary>
    ''' Gets the value from the given field. The values are generally formatted according to the current regional settings of the client machine.
    ''' </summary>
    ''' <param name="LineNr">The line to get the value from. The first line is 1.</param>
    ''' <param name="ColumnName">The name of the column to get the value from.</param>
    ''' <param name="ErrorMessage">Parameter passed by reference which is used in case of an error to return the error message. In case of success ReturnMessage never returns a value.</param>
    ''' <returns>The value of the field or nothing if an error occur.</returns>
    Private Function GetMinuteFieldValueInternal(ByVal LineNr As Integer, ByVal ColumnName As String, ByRef ErrorMessage As String) As Object
        ' Returns "" on every failure path, so an empty string does not by itself mean the field
        ' is empty.
        Try
            If MinuteTbl Is Nothing Then
                GetFullData()
            End If
            Dim columnIdx As Integer = GetMinuteFieldID(ColumnName)
            Dim lineNrIdx As Integer = GetMinuteFieldID("LineNumber")
            If columnIdx > -1 Then
                ' The row is matched on the LineNumber column as a Double, and rows without a line
                ' number are skipped. The value is taken by the column's position among the
                ' readable MinutesColumnMappings. A missing row gives "", but a null cell is returned as
                ' DBNull.
                Dim result As Object = (From row In MinuteTbl Where Not row.IsNull(lineNrIdx) AndAlso row.Field(Of Double)(lineNrIdx) = LineNr Select row.Item(columnIdx)).FirstOrDefault
                ErrorMessage = ""
                If result Is Nothing Then
                    Return ""
                Else
                    Return result
                End If
            Else
                ' With the "RETURNMESSAGE" sentinel the caller receives the error text and no
                ' global message is set. Any other input raises the global message.
                If ErrorMessage = "RETURNMESSAGE" Then
                    ErrorMessage = ColumnName
                Else
                    SetGlobalErrorMessageIfEmpty("GetMinuteFieldValue", My.Resources.Resources.ErrorReadingField & " " & ColumnName, -1)
                End If
                Return ""
            End If
        Catch ex As Exception
            If ErrorMessage = "RETURNMESSAGE" Then
                ErrorMessage = ColumnName + ControlChars.NewLine + ex.Message
            Else
                SetGlobalErrorMessageIfEmpty("GetMinuteFieldValue", My.Resources.Resources.ErrorReadingField & " " & ColumnName & ControlChars.NewLine & ex.Message, -1)
            End If
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Gets the Id of a given column. It works both for fields defined in the database and for fields defined during the export. 
    ''' </summary>
    ''' <param name="ColumnName">The column name to chek if exist.</param>
    ''' <returns>The ID of the column; -1 if not fuond.</returns>
    Private Function GetMinuteFieldID(ByVal ColumnName As String) As Integer
        ' Mnemonics are compared case-insensitively and the first match wins. The index is a
        ' position among the mappings included for reading, matching the loaded table's columns.
        Dim readableIdx As Integer = 0
        For intCount As Integer = 0 To MinutesColumnMappings.Count - 1
            If Not MinutesColumnMappings.Item(intCount).IncludedForReading Then Continue For
            If MinutesColumnMappings.Item(intCount).Mnemonic.ToLower = ColumnName.ToLower Then
                Return readableIdx
            End If
            readableIdx += 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Gets a data table with the field values of all the minutes.
    ''' </summary>
    ''' <param name="ColumnMapping">The column mappings to be extracted.</param>
    ''' <returns>The dattable containing the minutes values.</returns>
    Private Function GetDataForMinutes(ColumnMapping() As IColumnMapping, ByRef ErrorMessage As String) As DataTable

        ErrorMessage = ""

        Dim GetFromCache As Dictionary(Of String, Dictionary(Of Integer, Object)) = New Dictionary(Of String, Dictionary(Of Integer, Object))
        For Counter As Integer = 0 To ColumnMapping.Length - 1
            If ColumnMapping(Counter).IncludedForReading Then
                GetFromCache.Add(ColumnMapping(Counter).Mnemonic, Nothing)
            End If
        Next

        Dim UpperLimmit As Integer = 0
        ' The read is aimed at the task's version by swapping ProgressStatement. Finally restores
        ' it, so the estimate keeps its own setting even when the read throws. The same pattern
        ' appears in every read below.
        Dim hold = underlyingEstimate.ProgressStatement
        Try
            underlyingEstimate.ProgressStatement = Task.Wbs.Version.Version
            ' This one task ID passes True as the sixth GetRowInfo argument. Every other task
            ' passes False.
            If Task.HexID = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                UpperLimmit = underlyingEstimate.GetRowInfo(Task.HexID, -1, -1, GetFromCache, False, True, True, True)
            Else
                UpperLimmit = underlyingEstimate.GetRowInfo(Task.HexID, -1, -1, GetFromCache, False, False, True, True)
            End If
        Finally
            underlyingEstimate.ProgressStatement = hold
        End Try

        ' Zero or less means the task has no rows. The caller then gets Nothing and the
        ' TaskContainsNoRow message.
        If UpperLimmit > 0 Then
            Dim DataTable As DataTable = New DataTable
            For Counter As Integer = 0 To ColumnMapping.Length - 1
                If ColumnMapping(Counter).IncludedForReading Then
                    Dim DataColumn As DataColumn = Nothing
                    DataColumn = New DataColumn(ColumnMapping(Counter).Mnemonic)
                    ' Numeric fields become Double and Text fields become String. Any other field
                    ' type is treated as DateTime.
                    If ColumnMapping(Counter).FieldType = TypeOfField.Numeric Then
                        DataColumn.DataType = Type.GetType("System.Double")
                    ElseIf ColumnMapping(Counter).FieldType = TypeOfField.Text Then
                        DataColumn.DataType = Type.GetType("System.String")
                    Else
                        DataColumn.DataType = Type.GetType("System.DateTime")
                    End If
                    DataTable.Columns.Add(DataColumn)
                End If
            Next
            ' GetRowInfo returns one past the last row, so an UpperLimmit of 5 gives rows 1 to 4.
            ' An UpperLimmit of 1 gives a table with columns but no rows.
            For rowCounter As Integer = 1 To UpperLimmit - 1
                Dim DataRow As DataRow = DataTable.Rows.Add()
                For counter As Integer = 0 To ColumnMapping.Length - 1
                    If ColumnMapping(counter).IncludedForReading Then
                        ' A value that fails conversion leaves its cell as DBNull. The row is
                        ' still kept and the other columns are still filled.
                        Try
                            If ColumnMapping(counter).FieldType = TypeOfField.Numeric Then
                                DataRow(ColumnMapping(counter).Mnemonic) = CDbl(GetFromCache(ColumnMapping(counter).Mnemonic)(rowCounter))
                            ElseIf ColumnMapping(counter).FieldType = TypeOfField.Text Then
                                DataRow(ColumnMapping(counter).Mnemonic) = CStr(GetFromCache(ColumnMapping(counter).Mnemonic)(rowCounter))
                            Else
                                DataRow(ColumnMapping(counter).Mnemonic) = CDate(GetFromCache(ColumnMapping(counter).Mnemonic)(rowCounter))
                            End If
                            ' LineNumber is overwritten with the row's position, so it always
                            ' follows the order of the rows. If the conversion above fails, this
                            ' line is skipped and the cell stays null.
                            If ColumnMapping(counter).Mnemonic = "LineNumber" Then DataRow("LineNumber") = rowCounter
                        Catch ex As Exception

                        End Try
                    End If
                Next
            Next
            Return DataTable
        Else
            ErrorMessage = String.Format(My.Resources.Resources.TaskContainsNoRow, Task.HexID)
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Create the outline for the rows from firstRow to lastRow.
    ''' </summary>
    ''' <param name="firstRow">First row to be groupped.</param>
    ''' <param name="lastRow">Last row to be groupped.</param>
    Public Sub GroupRows(ByVal firstRow As Integer, ByVal lastRow As Integer) Implements IMinute.GroupRows
        ' Row limits come from the loaded table. If it could not be built, the count is -1 and
        ' every row is rejected.
        Dim rowCount As Integer = GetRowsCount()
        If firstRow < 1 OrElse firstRow > rowCount Then Throw New ArgumentOutOfRangeException(NameOf(firstRow))
        If lastRow < 1 OrElse lastRow > rowCount Then Throw New ArgumentOutOfRangeException(NameOf(lastRow))
        If lastRow < firstRow Then Throw New ArgumentException("The lastRow parameter is less then firstRow.")
        Try
            ' False creates the group, while UngroupRows passes True.
            underlyingEstimate.SetStatusOfGroup(Task.HexID, firstRow, lastRow, False)
        Catch ex As Exception
            Throw New QdvApiException("Cannot group or ungroup rows.", ErrorIDs.CannotGroupOrUngroupRows, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Remove the outline for the rows from firstRow to lastRow.
    ''' </summary>
    ''' <param name="firstRow">First row to be groupped.</param>
    ''' <param name="lastRow">Last row to be groupped.</param>
    Public Sub UngroupRows(ByVal firstRow As Integer, ByVal lastRow As Integer) Implements IMinute.UngroupRows
        Dim rowCount As Integer = GetRowsCount()
        If firstRow < 1 OrElse firstRow > rowCount Then Throw New ArgumentOutOfRangeException(NameOf(firstRow))
        If lastRow < 1 OrElse lastRow > rowCount Then Throw New ArgumentOutOfRangeException(NameOf(lastRow))
        If lastRow < firstRow Then Throw New ArgumentException("The lastRow parameter is less then firstRow.")
        Try
            underlyingEstimate.SetStatusOfGroup(Task.HexID, firstRow, lastRow, True)
        Catch ex As Exception
            Throw New QdvApiException("Cannot group or ungroup rows.", ErrorIDs.CannotGroupOrUngroupRows, ex)
        End Try
    End Sub

End Class
