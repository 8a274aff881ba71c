Imports System.Globalization
Imports Ixdaza.UserApi
Imports SpreadsheetGear

Partial Friend Class Wbs
    Implements IWbs
    Implements MicroLanguageApi.IWbsForMicroLang


    ''' <summary>
    ''' Holds a hex id projected from a WbsTbl row. It is typed Object because row.Item returns
    ''' Object.
    ''' </summary>
    Private Class TmpTask
        Public Property HexID As Object
    End Class

#Region "Member variables"
    Private underlyingEstimate As QDAPI.Estimate
    Private apiEstimate As QDVEstimate

    ''' <summary>
    ''' The same WbsSheets object is handed to every Task. Refresh assigns its fields instead of
    ''' replacing it, so existing tasks see the reloaded workbook.
    ''' </summary>
    Private wbsSheets As New WbsSheets

    ''' <summary>
    ''' Keyed by the 24-character hex id. Entries whose Kind has become Invalid are removed when
    ''' they are next looked up.
    ''' </summary>
    Private AllTasks As IDictionary(Of String, ITask) = New Dictionary(Of String, ITask)
    Friend MinutesRawDataCache As Dictionary(Of String, DataTable)

    Private _LicenseManager As ILicenseManager = Nothing
#End Region

#Region "Properties"
    Private ReadOnly Property LicenseManager As ILicenseManager
        Get
            ' Falls back to a NullLicenceManager, so CheckLicense can always be called.
            If _LicenseManager Is Nothing Then _LicenseManager = New NullLicenceManager
            Return _LicenseManager
        End Get
    End Property

    ''' <summary>
    ''' Records the totals layout of the cached WbsTbl. GetFullData(False) returns the cached table
    ''' even when a different layout is asked for.
    ''' </summary>
    Private WbsTblTotalsLocation As LocationOfTotals? = Nothing

    Private _WbsTbl As DataTable = Nothing
    Private Property WbsTbl As DataTable
        Get
            Return _WbsTbl
        End Get
        Set(value As DataTable)
            _WbsTbl = value
            ' Must reset root when WbsTbl is changed
            _Root = Nothing
        End Set
    End Property

    Private _ColumnMappings As New List(Of IColumnMapping)
    ''' <summary>
    ''' Returned by reference, and callers may change it. See Refresh for when the instance is
    ''' replaced.
    ''' </summary>
    ReadOnly Property ColumnMappings As List(Of IColumnMapping) Implements IWbs.ColumnMappings
        Get
            Return _ColumnMappings
        End Get
    End Property

    Private _Root As ITask = Nothing
    ''' <summary>
    ''' When the WBS yields no hex ids, _Root stays Nothing and every access repeats the rebuild.
    ''' </summary>
    ReadOnly Property Root As ITask Implements IWbs.Root
        Get
            ' Make sure we always return the root of the task tree even in case the estimate has been refreshed
            If _Root Is Nothing Then
                RebuildTaskTreeNonDestructively() ' refreshes _Root at the end of execution
            End If
            Return _Root
        End Get
    End Property

    Private _Version As IEstimateVersion
    ReadOnly Property Version As IEstimateVersion Implements IWbs.Version
        Get
            Return _Version
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Initializes a new instance of the class <see cref="Wbs"/>.
    ''' This constructor expects that there is no old WBS when it is called.
    ''' </summary>
    Friend Sub New(ByVal apiEstimate As QDVEstimate, ByVal underlyingEstimate As QDAPI.Estimate, ByVal version As IEstimateVersion, licenseMgr As ILicenseManager)
        ' Loads nothing. The workbook, mappings and tree come from Refresh, or on first access to
        ' Root or GetFullData.
        MyBase.New()

        Me.apiEstimate = apiEstimate
        Me.underlyingEstimate = underlyingEstimate
        _Version = version
        _LicenseManager = licenseMgr
    End Sub

#Region "IWbs Methods implementation"
    ''' <summary>
    ''' Reloads all data from WBS.
    ''' All old information is removed and data are reloaded from WBS.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Refresh() Implements IWbs.Refresh
        ' Clearing first sets WbsTbl to Nothing, which also resets _Root, and it drops every
        ' task's minute cache before the mappings change.
        ClearFullDataCache()

        Dim mapping As List(Of IColumnMapping)

        If Not IsNothing(apiEstimate._RestrictFieldsFromWBSToSpeedUp) Then

            Dim reducedFieldList = apiEstimate._RestrictFieldsFromWBSToSpeedUp

            'THIS WILL LOOP TWICE ONLY ON THE REQUIRED FIELDS
            mapping = GetWbsMappingAndRefreshSheets()
            ColumnMappings.Clear()


            ' These eight built-ins must stay first and in this order, because
            ' AddRowToWBSDataTable reads fieldsToGet(0) to fieldsToGet(7) by index: HexIndex,
            ' IsATask, Level, ByTotal, IsOptional, IsForced, OrdinalPosition, RowWithTotal.
            ' GetMappingForWBS adds them in the same order.
            Dim requiredFieldsWbs As New List(Of String)

            requiredFieldsWbs.Add("WBS_HexIndex")
            requiredFieldsWbs.Add("WBS_IsATask")
            requiredFieldsWbs.Add("WBS_Level")
            requiredFieldsWbs.Add("WBS_ByTotal")
            requiredFieldsWbs.Add("WBS_IsOptional")
            requiredFieldsWbs.Add("WBS_IsForced")
            requiredFieldsWbs.Add("WBS_OrdinalPosition")
            requiredFieldsWbs.Add("WBS_RowWithTotal")

            For Each F In requiredFieldsWbs
                For Each m In mapping
                    ' Case-insensitive match. Contains keeps a field that is both required and
                    ' requested, or requested twice, to one entry.
                    If m.Mnemonic.ToLower = F.ToLower Then
                        If Not ColumnMappings.Contains(m) Then ColumnMappings.Add(m)
                    End If
                Next
            Next

            ' Requested fields follow the built-ins in the order given. Names with no mapping are
            ' dropped without notice.
            For Each F In reducedFieldList
                For Each m In mapping
                    If m.Mnemonic.ToLower = F.ToLower Then
                        If Not ColumnMappings.Contains(m) Then ColumnMappings.Add(m)
                    End If
                Next
            Next

        Else
            'THIS WILL LOOP ON EVERY FIELD
            _ColumnMappings = GetWbsMappingAndRefreshSheets()

        End If

        ' The tree is rebuilt after the mappings are set, because the rebuild loads WbsTbl through
        ' GetFullData using ColumnMappings.
        RebuildTaskTreeNonDestructively() ' refreshes _Root
    End Sub

    ''' <summary>
    ''' Sheet 0 is the condensed sheet and sheet 1 the expanded one, a convention used throughout
    ''' this class. Returns an empty list when there is no workbook, and Nothing after an error with
    ''' the global message set.
    ''' </summary>
    Private Function GetWbsMappingAndRefreshSheets() As List(Of IColumnMapping)
        Try
            wbsSheets._WBSWorkbook = underlyingEstimate.GetWBSWorkbook(Version.Version)

            If IsNothing(wbsSheets._WBSWorkbook) Then Return New List(Of IColumnMapping)

            wbsSheets._WBSCondensedSheet = wbsSheets._WBSWorkbook.Sheets(0)
            wbsSheets._WBSExpandedSheet = wbsSheets._WBSWorkbook.Sheets(1)

            Return GetMappingForWBS()

        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty("GetWBSMapping", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Mappings with position -1 have no expanded-sheet column. OrdinalPosition and RowWithTotal
    ''' are computed in AddRowToWBSDataTable instead of read from a cell.
    ''' </summary>
    Private Function GetMappingForWBS() As List(Of IColumnMapping)
        Dim mnemonics As List(Of IColumnMapping) = New List(Of IColumnMapping)
        Dim TmpMapping As QDVAPIFunctions.Mapping


        TmpMapping = New QDVAPIFunctions.Mapping
        TmpMapping.PrivateFieldMnemonic = "WBS_HexIndex"
        TmpMapping.PrivateFieldDisplayedName = "Hexadecimal Index of node"
        TmpMapping.PrivateFieldType = TypeOfField.TypeString
        TmpMapping.MustReadField = True
        TmpMapping.ColPosInExpanded = 0
        TmpMapping._Category = ColumnCategory.ForBuilt_in
        mnemonics.Add(TmpMapping)

        TmpMapping = New QDVAPIFunctions.Mapping
        TmpMapping.PrivateFieldMnemonic = "WBS_IsATask"
        TmpMapping.PrivateFieldDisplayedName = "Is a task, not a chapter"
        TmpMapping.PrivateFieldType = TypeOfField.TypeNumber
        TmpMapping.MustReadField = True
        TmpMapping.ColPosInExpanded = 1
        TmpMapping._Category = ColumnCategory.ForBuilt_in
        mnemonics.Add(TmpMapping)

        TmpMapping = New QDVAPIFunctions.Mapping
        TmpMapping.PrivateFieldMnemonic = "WBS_Level"
        TmpMapping.PrivateFieldDisplayedName = "Depth in structure"
        TmpMapping.PrivateFieldType = TypeOfField.TypeNumber
        TmpMapping.MustReadField = True
        TmpMapping.ColPosInExpanded = 2
        TmpMapping._Category = ColumnCategory.ForBuilt_in
        mnemonics.Add(TmpMapping)

        TmpMapping = New QDVAPIFunctions.Mapping
        TmpMapping.PrivateFieldMnemonic = "WBS_ByTotal"
        TmpMapping.PrivateFieldDisplayedName = "Task is evaluated by total"
        TmpMapping.PrivateFieldType = TypeOfField.TypeNumber
        TmpMapping.MustReadField = True
        TmpMapping.ColPosInExpanded = 3
        TmpMapping._Category = ColumnCategory.ForBuilt_in
        mnemonics.Add(TmpMapping)

        TmpMapping = New QDVAPIFunctions.Mapping
        TmpMapping.PrivateFieldMnemonic = "WBS_IsOptional"
        TmpMapping.PrivateFieldDisplayedName = "Node is an option"
        TmpMapping.PrivateFieldType = TypeOfField.TypeNumber
        TmpMapping.MustReadField = True
        TmpMapping.ColPosInExpanded = 4
        TmpMapping._Category = ColumnCategory.ForBuilt_in
        mnemonics.Add(TmpMapping)

        TmpMapping = New QDVAPIFunctions.Mapping
        TmpMapping.PrivateFieldMnemonic = "WBS_IsForced"
        TmpMapping.PrivateFieldDisplayedName = "Price is forced in WBS"
        TmpMapping.PrivateFieldType = TypeOfField.TypeNumber
        TmpMapping.MustReadField = True
        TmpMapping.ColPosInExpanded = 9
        TmpMapping._Category = ColumnCategory.ForBuilt_in
        mnemonics.Add(TmpMapping)

        TmpMapping = New QDVAPIFunctions.Mapping
        TmpMapping.PrivateFieldMnemonic = "WBS_OrdinalPosition"
        TmpMapping.PrivateFieldDisplayedName = "Position On Screen"
        TmpMapping.PrivateFieldType = TypeOfField.TypeNumber
        TmpMapping.MustReadField = True
        TmpMapping.ColPosInExpanded = -1
        TmpMapping._Category = ColumnCategory.ForBuilt_in
        mnemonics.Add(TmpMapping)

        TmpMapping = New QDVAPIFunctions.Mapping
        TmpMapping.PrivateFieldMnemonic = "WBS_RowWithTotal"
        TmpMapping.PrivateFieldDisplayedName = "Contains total of a branch"
        TmpMapping.PrivateFieldType = TypeOfField.TypeNumber
        TmpMapping.MustReadField = True
        TmpMapping.ColPosInExpanded = -1
        TmpMapping._Category = ColumnCategory.ForBuilt_in
        mnemonics.Add(TmpMapping)

        Dim fieldsRepository As QDAPI.WbsFieldsRepository = underlyingEstimate.WbsFieldsRepository
        fieldsRepository.AdaptFieldsPositions(-1)
        For Each wbsField In fieldsRepository.GetAllFields
            ' Master fields of multicolumn breakdowns are skipped. Their breakdown fields are
            ' listed and get their type in the Case Else branch of GetWbsFieldDataType.
            If wbsField.IsMulticolumnBreakdownMasterField Then Continue For

            Dim currentFieldMnemonic = wbsField.Mnemonic

            ' The first definition wins, so a repository field with a built-in mnemonic keeps the
            ' hard-coded mapping above. This comparison is case-sensitive, unlike the one in
            ' Refresh.
            If Not mnemonics.Exists(Function(mapping As IColumnMapping) mapping.Mnemonic = currentFieldMnemonic) Then

                TmpMapping = New QDVAPIFunctions.Mapping
                TmpMapping.PrivateFieldMnemonic = currentFieldMnemonic
                TmpMapping.ColPosInExpanded = wbsField.Formatting.ColumnPosition

                Dim fieldHeader As String = fieldsRepository.EvaluateLocalizedFormula(wbsField.FieldName)
                Dim fieldSubheader As String = fieldsRepository.EvaluateLocalizedFormula(wbsField.SubHeader)

                Dim resultingFieldName As String = ""

                ' Header and sub-header are joined with a space, so "Cost" and "per unit" give
                ' "Cost per unit". When both are empty the name stays "".
                If fieldHeader <> "" And fieldSubheader <> "" Then
                    resultingFieldName = fieldHeader & " " & fieldSubheader
                ElseIf fieldHeader = "" Then
                    resultingFieldName = fieldSubheader
                ElseIf fieldSubheader = "" Then
                    resultingFieldName = fieldHeader
                End If

                ' CR and LF each become a space, so a CRLF header break leaves two spaces.
                resultingFieldName = resultingFieldName.Replace(vbCr, " ")
                resultingFieldName = resultingFieldName.Replace(vbLf, " ")

                TmpMapping.PrivateFieldDisplayedName = resultingFieldName

                ' For user fields this may scan the whole workbook column, once per field.
                TmpMapping.PrivateFieldType = GetWbsFieldDataType(wbsField, wbsSheets._WBSWorkbook)

                Select Case wbsField.Kind
                    Case Ixdaza.CommonApi.WbsFieldKind.NativeField
                        TmpMapping._Category = ColumnCategory.ForBuilt_in

                    Case Ixdaza.CommonApi.WbsFieldKind.FreeField
                        TmpMapping._Category = ColumnCategory.ForUserValues

                    Case Else
                        TmpMapping._Category = ColumnCategory.Unknown

                End Select

                TmpMapping.MustReadField = True 'ALL FIELDS IN WBS ARE MANDATORY

                mnemonics.Add(TmpMapping)
            End If
        Next

        Return mnemonics
    End Function

    ''' <summary>
    ''' This function returns the data type of a given WBS field
    ''' </summary>
    ''' <param name="field"></param>
    ''' <param name="WbsWorkbook"></param>
    ''' <returns></returns>
    Private Function GetWbsFieldDataType(ByVal field As QDAPI.WbsField, WbsWorkbook As IWorkbook) As TypeOfField
        Dim DataTypeOfCell As TypeOfField

        Dim fieldName = field.Mnemonic
        Dim fieldKind As Ixdaza.CommonApi.WbsFieldKind = field.Kind
        Select Case fieldKind
            Case Ixdaza.CommonApi.WbsFieldKind.FreeField
                ' User fields whose mnemonic starts with DESCRIPTION_ or UNIT_ (any case) start as
                ' text. All other user fields start as numbers.
                If Left(UCase(fieldName) & Space(20), Len("DESCRIPTION_")) = "DESCRIPTION_" Or _
                        Left(UCase(fieldName) & Space(20), Len("UNIT_")) = "UNIT_" Then
                    DataTypeOfCell = TypeOfField.TypeString
                Else
                    DataTypeOfCell = TypeOfField.TypeNumber
                End If

                ' The number format overrides the name rule: "@" means text, and a format
                ' containing "DATE" in any case means date. Otherwise the column scan can only
                ' turn the field into text, never back into a number.
                Dim DataFormat As String
                DataFormat = field.Formatting.DataFormatting.NumberFormat
                If DataFormat = "@" Then
                    DataTypeOfCell = TypeOfField.TypeString
                ElseIf InStr(UCase(DataFormat), "DATE") <> 0 Then
                    DataTypeOfCell = TypeOfField.TypeDate
                Else
                    If WbsColumnContainsNonNumericData(field.Formatting.ColumnPosition, WbsWorkbook) Then
                        DataTypeOfCell = TypeOfField.TypeString
                    End If
                End If

            Case Ixdaza.CommonApi.WbsFieldKind.NativeField
                Select Case UCase(fieldName)
                    Case "WBS_ITEM", "WBS_DESCRIPTION", "WBS_UNIT"
                        DataTypeOfCell = TypeOfField.TypeString
                    Case Else
                        DataTypeOfCell = TypeOfField.TypeNumber
                End Select

            ' A progress field takes the type of the field it references. When there is none it is
            ' text.
            Case Ixdaza.CommonApi.WbsFieldKind.ProgressFieldReference
                Dim field2 = underlyingEstimate.WbsFieldsRepository.GetReferencedFieldOfProgressField(field)
                If field2 IsNot Nothing Then
                    Return GetWbsFieldDataType(field2, WbsWorkbook)
                Else
                    Return TypeOfField.TypeString
                End If

            Case Else
                ' Breakdown of a multicolumn breakdown field
                ' Determine data type from data type of the corresponding multicolumn breakdown field
                Dim mcbKey = field.BreakdownInfo.GetMasterField.BreakdownInfo.MasterBreakdown.BreakdownMainField
                ' Matched case-insensitively against the estimate's minute mappings. When a match
                ' is found its type wins and the number format is not consulted.
                Dim mcbTypeInfo = apiEstimate.MinutesColumnMappings.FirstOrDefault(Function(m) m.Mnemonic.Equals(mcbKey, StringComparison.OrdinalIgnoreCase))

                If mcbTypeInfo IsNot Nothing Then
                    DataTypeOfCell = mcbTypeInfo.FieldType
                Else
                    DataTypeOfCell = TypeOfField.TypeNumber

                    Dim DataFormat As String
                    DataFormat = field.Formatting.DataFormatting.NumberFormat
                    If DataFormat = "@" Then
                        DataTypeOfCell = TypeOfField.TypeString
                    ElseIf InStr(UCase(DataFormat), "DATE") <> 0 Then
                        DataTypeOfCell = TypeOfField.TypeDate
                    Else
                        If WbsColumnContainsNonNumericData(field.Formatting.ColumnPosition, WbsWorkbook) Then
                            DataTypeOfCell = TypeOfField.TypeString
                        End If
                    End If
                End If
        End Select

        Return DataTypeOfCell
    End Function

    ''' <summary>
    ''' Scans the expanded sheet from row 12 up to the row before the first data row, then from the
    ''' row after the formula row to the last used row. A missing sheet or any error counts as
    ''' False.
    ''' </summary>
    Private Function WbsColumnContainsNonNumericData(colIndex As Integer, wbsWorkbook As IWorkbook) As Boolean
        Dim condensedSheet = wbsWorkbook?.Worksheets(0)
        Dim expandedSheet = wbsWorkbook?.Worksheets(1)

        If condensedSheet IsNot Nothing AndAlso expandedSheet IsNot Nothing Then

            Try
                Dim rowForHeaders As Integer = 12
                ' Zero-based last used row: UsedRange.Row 0 with RowCount 120 gives 119.
                Dim lastRow As Integer = expandedSheet.UsedRange.Row + expandedSheet.UsedRange.RowCount - 1
                ' With 40 in that cell and FreeAreaSize 5: firstDataRow = 39, the first scan
                ' covers rows 12 to 38, formulaRow = 47, and the second scan starts at row 48.
                Dim firstDataRow As Integer = CInt(condensedSheet.Cells(2, 228).Value) - 1
                Dim lastDataRow As Integer = firstDataRow - 1
                Dim formulaRow As Integer = 0
                Dim freeAreaSize As Integer = 0

                Try
                    ' FreeAreaSize stays 0 when the value is missing or cannot be converted.
                    freeAreaSize = CInt(underlyingEstimate.GetInformationValue("FreeAreaSize", False))
                Catch ex As Exception

                End Try


                formulaRow = firstDataRow + 3 + freeAreaSize

                ' IValues reads raw cell values without building a range object for each cell.
                Dim expandedValues = DirectCast(expandedSheet, SpreadsheetGear.Advanced.Cells.IValues)

                For r = rowForHeaders To lastDataRow
                    Dim valueIsText = expandedValues(r, colIndex)?.Type = SpreadsheetGear.Advanced.Cells.ValueType.Text
                    If (Not valueIsText.HasValue Or valueIsText) AndAlso Not String.IsNullOrEmpty(expandedValues(r, colIndex)?.Text) AndAlso valueIsText IsNot Nothing Then
                        Return True
                    End If
                Next

                For r = formulaRow + 1 To lastRow
                    Dim valueIsText As Boolean? = expandedValues(r, colIndex)?.Type = SpreadsheetGear.Advanced.Cells.ValueType.Text
                    If (Not valueIsText.HasValue Or valueIsText) AndAlso Not String.IsNullOrEmpty(expandedValues(r, colIndex)?.Text) AndAlso valueIsText IsNot Nothing Then
                        Return True
                    End If
                Next
            Catch ex As Exception
            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing with ErrorMessage set when the call throws. It can also return Nothing with
    ''' an empty message, so callers check both.
    ''' </summary>
    Private Function GetWbsWbook(ByRef ErrorMessage As String) As IWorkbook
        ErrorMessage = ""
        Dim WbsWbook As IWorkbook = Nothing
        Try
            WbsWbook = underlyingEstimate.GetWBSWorkbook(Version.Version)
        Catch ex As Exception
            ErrorMessage = ex.Message
            Return Nothing
        End Try

        Return WbsWbook
    End Function

    ''' <summary>
    ''' Deletes the given task in the WBS and all its sub-tasks are deleted too.
    ''' </summary>
    ''' <param name="task">the task to be deleted</param>
    ''' <param name="AllowMoveDataUp">In case we are deleting a branch that has siblings, the problems arise in connection with repetitions and boosting. If AllowMoveDataUp is True then repetitions are copied into the first sibling and boosting data are summed</param>
    ''' <param name="AutoRenumbering">If the hex index of the WBS lines have to be recalculated. 
    ''' Keep it true if called from online live environment, crash if true when called by another Quick Application</param>
    Public Sub DeleteTask(task As ITask, Optional ByVal AllowMoveDataUp As Boolean = False, Optional ByVal AutoRenumbering As Boolean = True) Implements Ixdaza.UserApi.IWbs.DeleteTask
        ' The version is checked here before the task does the deletion.
        EnsureEstimateVersionIsEditable(Version)
        task.DeleteTask(AllowMoveDataUp, AutoRenumbering)
    End Sub

    ''' <summary>
    ''' Performs all cleanup and updates structures used in running estimate
    ''' </summary>
    ''' <param name="task">the task to be deleted</param>
    Friend Sub OnTaskDeleted(ByVal task As ITask)
        ' Private minutes data cache statements remained when a branch was deleted with ctrl+shift+"-"
        RefreshAllTasks()
    End Sub

    ''' <summary>
    ''' Inserts a new column in WBS.
    ''' </summary>
    ''' <param name="ColumnID">the ID of the column to be added - must start with the prefix WBS_. The data type will be deducted based on the prefix of the name.
    ''' </param>
    ''' <param name="BeforeColumn">the column position where the new column has to be placed before</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsFieldsRepository.AddField instead." & vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Sub InsertColumnIntoWorkbook(ByVal ColumnID As String, Optional ByVal BeforeColumn As Integer = 0) Implements IWbs.InsertColumnIntoWorkbook
        LicenseManager.CheckLicense()

        EnsureEstimateVersionIsEditable(Version)

        Try
            Dim fieldKind = underlyingEstimate.WbsFieldsRepository.GetFieldKindByConstructedID(ColumnID)
            Dim field = underlyingEstimate.WbsFieldsRepository.CreateFieldInstance(fieldKind, ColumnID)
            ' API column numbers count from the Item column as 0, while field positions start at
            ' 26. BeforeColumn 0 therefore becomes position 26. The same offset is added in the
            ' column setters below.
            field.Formatting.ColumnPosition = BeforeColumn + 26
            underlyingEstimate.WbsFieldsRepository.AddField(field, "Admin")
            underlyingEstimate.WbsFieldsRepository.RepaintWbsWithChanges()
        Catch ex As Exception
            Dim errorId As Integer = 10551
            Dim errMsg As String = "Failed to insert column in WBS: " & ex.Message
            SetGlobalErrorMessageIfEmpty("InsertColumnIntoWorkbook", errMsg)
            Throw New QdvApiException(errMsg, errorId, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the permissions for the given column in the WBS: 
    ''' determines whether in the given column is possible to write in the WBS branches and/or the minutes and/or the estimation totals of the branches.
    ''' </summary>
    ''' <param name="ColumnNumber">column position in the WBS</param>
    ''' <param name="AllowBranches">if true permission is given to write in the WBS branches</param>
    ''' <param name="AllowMinutes">if true permission is given to write in the minutes</param>
    ''' <param name="AllowTotals">if true permission is given to write in the totals in the WBS</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsField.EditContext instead." & vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Sub SetPermissionsOfColumn(ByVal ColumnNumber As Integer,
                                      ByVal AllowBranches As Boolean,
                                      ByVal AllowMinutes As Boolean,
                                      ByVal AllowTotals As Boolean) Implements IWbs.SetPermissionsOfColumn

        EnsureEstimateVersionIsEditable(Version)

        Try
            Dim field As QDAPI.WbsField = GetFieldAtPositionOrThrow(ColumnNumber + 26)

            ' Free is always set and each Allow flag adds one context. AllowBranches with
            ' AllowTotals gives Free Or Structure Or Totals. The previous edit context is
            ' replaced, not merged.
            Dim newEditContext As Ixdaza.CommonApi.WbsFieldAllowedContext = Ixdaza.CommonApi.WbsFieldAllowedContext.None
            newEditContext = newEditContext Or Ixdaza.CommonApi.WbsFieldAllowedContext.Free

            If AllowBranches Then newEditContext = newEditContext Or Ixdaza.CommonApi.WbsFieldAllowedContext.Structure
            If AllowMinutes Then newEditContext = newEditContext Or Ixdaza.CommonApi.WbsFieldAllowedContext.Minutes
            If AllowTotals Then newEditContext = newEditContext Or Ixdaza.CommonApi.WbsFieldAllowedContext.Totals

            field.EditContext = newEditContext
            underlyingEstimate.WbsFieldsRepository.UpdateField(field, "Admin", QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.AllowJustCosmeticChanges)

            underlyingEstimate.WbsFieldsRepository.RepaintWbsWithChanges()

        Catch ex As Exception
            Dim errorId As Integer = 10552
            Dim errorMessage As String = "Failed to set permissions to WBS column: " & ex.Message
            SetGlobalErrorMessageIfEmpty("SetPermissionsOfColumn", errorMessage)
            Throw New QdvApiException(errorMessage, errorId, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the WBS column at the given position or raises an exception in case the position is out of range or otherwise invalid (no field there).
    ''' </summary>
    ''' <param name="columnPosition">
    ''' The columnPosition is equal to columnIndex where the first WBS column ('Item') has index 0.
    ''' This is different from values used in WBS sheets in underlying VB6 code, they index of the first wbs column is 26.
    ''' </param>
    Private Function GetFieldAtPositionOrThrow(ByVal columnPosition As Integer) As QDAPI.WbsField
        Dim position As Integer = columnPosition
        ' Positions are adapted before ColumnPosition is compared, as in the other position
        ' lookups of this class.
        underlyingEstimate.WbsFieldsRepository.AdaptFieldsPositions(-1)
        ' The first match wins. Multicolumn breakdown master fields never match.
        Dim field As QDAPI.WbsField = underlyingEstimate.WbsFieldsRepository.GetAllFields.
            FirstOrDefault(Function(fld) fld.Formatting.ColumnPosition = position AndAlso
                                         Not fld.IsMulticolumnBreakdownMasterField)

        If field Is Nothing Then
            Throw New ArgumentException($"No WBS field found at columnPosition = {position}")
        End If

        Return field
    End Function

    ''' <summary>
    ''' Sets the description of a given column.
    ''' </summary>
    ''' <param name="ColumnNumber">the position of the column in the WBS</param>
    ''' <param name="Description">the column name</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsField.FieldName instead." & vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Sub SetColumnDescription(ByVal ColumnNumber As Integer, ByVal Description As String) Implements IWbs.SetColumnDescription
        EnsureEstimateVersionIsEditable(Version)

        Try
            Dim field As QDAPI.WbsField = GetFieldAtPositionOrThrow(ColumnNumber + 26)
            field.FieldName = Description
            underlyingEstimate.WbsFieldsRepository.UpdateField(field, "Admin", QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.AllowJustCosmeticChanges)
            underlyingEstimate.WbsFieldsRepository.RepaintWbsWithChanges()

        Catch ex As Exception
            Dim errorId As Integer = 10553
            Dim errorMessage As String = "Failed to set description to WBS column: " & ex.Message
            SetGlobalErrorMessageIfEmpty("SetColumnDescription", errorMessage)
            Throw New QdvApiException(errorMessage, errorId, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hides a column in the WBS.
    ''' </summary>
    ''' <param name="ColumnNumber">the position of the column in the WBS</param>
    ''' <param name="Visible">if true the column will be shown (unhidden)</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsField.Formatting property and then set HiddenByAdmin property instead." &
              vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Sub SetColumnVisibility(ByVal ColumnNumber As Integer, ByVal Visible As Boolean) Implements IWbs.SetColumnVisibility
        EnsureEstimateVersionIsEditable(Version)

        Try
            Dim field As QDAPI.WbsField = GetFieldAtPositionOrThrow(ColumnNumber + 26)
            field.Formatting.HiddenByUser = Not Visible
            underlyingEstimate.WbsFieldsRepository.UpdateField(field, QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.ConfirmStructuralChange)
            underlyingEstimate.WbsFieldsRepository.RepaintWbsWithChanges()

        Catch ex As Exception
            Dim errorId As Integer = 10554
            Dim errorMessage As String = "Failed to set visibility to WBS column: " & ex.Message
            SetGlobalErrorMessageIfEmpty("SetColumnVisibility", errorMessage)
            Throw New QdvApiException(errorMessage, errorId, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the values of a column of a given line of the Wbs to a given percentage/quantity field of the same line.
    ''' </summary>
    ''' <param name="ColumnID">the name of the column of which copy the content to the percentage/quantity field of the same line</param>
    ''' <param name="CopyToQuantity">if True copy the content of the column to the percentage/quantity field of the same line</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsField.ReturnValueToQuantityOfProgress instead." & vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Sub SetColumnCopyToQuantityFlag(ByVal ColumnID As String, ByVal CopyToQuantity As Boolean) Implements IWbs.SetColumnCopyToQuantityFlag
        EnsureEstimateVersionIsEditable(Version)

        Try
            Dim field As QDAPI.WbsField = Nothing
            Dim fieldNumericId As Integer
            ' The numeric ID is tried first. A number that matches no ID, or text like "1.5" that
            ' fails Integer.TryParse, falls back to lookup by mnemonic.
            If IsNumeric(ColumnID) AndAlso Integer.TryParse(ColumnID, fieldNumericId) Then
                field = underlyingEstimate.WbsFieldsRepository.GetField(fieldNumericId)
            End If

            ' if we have not retrieved the field yet == input was not a number, try to look it up by mnemonic
            If field Is Nothing Then
                field = underlyingEstimate.WbsFieldsRepository.GetFieldByMnemonic(ColumnID)
            End If

            ' check that we have found some field
            If field Is Nothing Then
                ' Thrown inside the Try, so the caller receives it only as the inner exception of
                ' QdvApiException 10558.
                Throw New ArgumentException("SetWBSColumnCopyToQuantityFlag must refer to a valid free column!")
            End If

            field.ReturnValueToQuantityOfProgress = CopyToQuantity
            underlyingEstimate.WbsFieldsRepository.UpdateField(field, "Admin", QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.AllowJustCosmeticChanges)
            underlyingEstimate.WbsFieldsRepository.RepaintWbsWithChanges()

        Catch ex As Exception
            Dim errorId As Integer = 10558
            Dim errorMessage As String = "Failed to set copy-to-quantity flag to WBS column: " & ex.Message
            SetGlobalErrorMessageIfEmpty("SetColumnCopyToQuantityFlag", errorMessage)
            Throw New QdvApiException(errorMessage, errorId, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the background colour of a given column of the WBS
    ''' </summary>
    ''' <param name="columnNameOrUniqueIdentifier">the name of the column. This parameter is case insensitive</param>
    ''' <param name="backgroundColor"></param>
    ''' <param name="useUniqueIdentifierInstead">if true then IN "columnNameOrUniqueIdentifier" there is the unique identifier and not the name of the column</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsField.Formatting property and then set DataFormatting.BackgroundColor property instead." &
              vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Sub SetColumnBackgroundColor(ByVal columnNameOrUniqueIdentifier As String,
                          ByVal backgroundColor As System.Drawing.Color,
                          Optional ByVal useUniqueIdentifierInstead As Boolean = False) Implements IWbs.SetColumnBackgroundColor
        ' The version check is inside the Try, so a non-editable version only sets the global
        ' message and does not throw.
        Try
            EnsureEstimateVersionIsEditable(Version)

            Dim fieldsToBeChanged As IEnumerable(Of QDAPI.WbsField) = GetFieldsByPartialMnemonicOrNumericId(columnNameOrUniqueIdentifier, useUniqueIdentifierInstead)

            For Each wbsField In fieldsToBeChanged
                wbsField.Formatting.DataFormatting.BackgroundColor = backgroundColor
                underlyingEstimate.WbsFieldsRepository.UpdateField(wbsField, QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.ConfirmStructuralChange)
            Next

            underlyingEstimate.WbsFieldsRepository.RepaintWbsWithChanges()
        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty("SetColumnBackgroundColor", "Cannot set background color " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns sequence of WBS fields that match the criteria given by "partialMnemonicOrNumericId" and "useNumericIdInstead" arguments.
    ''' </summary>
    ''' <param name="partialMnemonicOrNumericId">Criteria used to find the fields. If "useNumericIdInstead" argument is True then integer ID of the fields is expected, Otherwise it should be part of field's mnemonic.</param>
    ''' <param name="useNumericIdInstead">If this argument is True then integer ID is used as a criterion to search the fields, otherwise part of the mnemonic is used.</param>
    Private Function GetFieldsByPartialMnemonicOrNumericId(ByVal partialMnemonicOrNumericId As String, useNumericIdInstead As Boolean) As IEnumerable(Of QDAPI.WbsField)
        ' Returns Nothing in ID mode when the text is not an integer or no field has that ID. In
        ' name mode it is a deferred query over GetAllFields, evaluated each time it is
        ' enumerated, and it may yield several fields.
        Dim result As IEnumerable(Of QDAPI.WbsField) = Nothing

        If useNumericIdInstead Then
            Dim fieldId As Integer
            If Integer.TryParse(partialMnemonicOrNumericId, fieldId) Then
                Dim aField = underlyingEstimate.WbsFieldsRepository.GetField(fieldId)
                If aField IsNot Nothing Then result = New List(Of QDAPI.WbsField) From {aField}
            End If
        Else
            result = underlyingEstimate.WbsFieldsRepository.GetAllFields.
                Where(Function(fld) fld.PartialColumnIdFromRow7 = partialMnemonicOrNumericId)
        End If

        Return result
    End Function


    ''' <summary>
    ''' Sets the formula to the given column.
    ''' </summary>
    ''' <param name="columnNameOrUniqueIdentifier">the name of the column. This parameter is NOT case insensitive</param>
    ''' <param name="formulaInEnglish">the formula for this column. The formula is in english and always en-US format (comma as parameters separator!)</param>
    ''' <param name="useUniqueIdentifierInstead">if true then IN "columnNameOrUniqueIdentifier" there is the unique identifier and not the name of the column</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsField.Formula instead." & vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Sub SetColumnFormula(ByVal columnNameOrUniqueIdentifier As String,
                          ByVal formulaInEnglish As String,
                          Optional ByVal useUniqueIdentifierInstead As Boolean = False) Implements IWbs.SetColumnFormula

        ' As in SetColumnBackgroundColor, every failure, including a non-editable version, is only
        ' recorded.
        Try
            EnsureEstimateVersionIsEditable(Version)

            Dim fieldsToBeChanged As IEnumerable(Of QDAPI.WbsField) = GetFieldsByPartialMnemonicOrNumericId(columnNameOrUniqueIdentifier, useUniqueIdentifierInstead)

            For Each wbsField In fieldsToBeChanged
                ' Only UserNumber fields that already have a formula are changed. Others are
                ' skipped without notice, and an empty formulaInEnglish changes nothing.
                If wbsField.Kind <> Ixdaza.CommonApi.WbsFieldKind.FreeField OrElse Not wbsField.HasFormula Then Continue For
                Dim formulaInFieldFormat As String = ""
                Dim allFieldDefinitions = underlyingEstimate.WbsFieldsRepository.GetAllFields
                If Not String.IsNullOrEmpty(formulaInEnglish) Then
                    ' A missing leading "=" is added, so "A+B" becomes "=A+B". The text is parsed
                    ' with the invariant culture, so commas separate arguments.
                    If Not formulaInEnglish.TrimStart.StartsWith("=") Then
                        formulaInEnglish = "=" & formulaInEnglish
                    End If

                    formulaInFieldFormat = QDAPI.WbsFieldsRepository.ConvertExcelFormulaToFieldFormula(formulaInEnglish, CultureInfo.InvariantCulture, 4, allFieldDefinitions)
                    wbsField.Formula = formulaInFieldFormat
                    underlyingEstimate.WbsFieldsRepository.UpdateField(wbsField, "Admin", QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.AllowJustCosmeticChanges)
                End If
            Next

            underlyingEstimate.WbsFieldsRepository.RepaintWbsWithChanges()

        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty("SetColumnFormula", "Cannot set formula " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the column position of the column identified in the parameter "columnNameOrUniqueIdentifier".
    ''' Return Value: -1 in case of error
    ''' </summary>
    ''' <param name="columnNameOrUniqueIdentifier">column name</param>
    ''' <param name="useUniqueIdentifierInstead">if true then IN "columnNameOrUniqueIdentifier" there is the unique identifier and not the name of the column</param>
    ''' <remarks>
    ''' The columnPosition of the result is equal to columnIndex where the first WBS column ('Item') has index 0.
    ''' This is different from values used in WBS sheets in underlying VB6 code, they index of the first wbs column is 26.
    ''' </remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsField.Formatting property and then get ColumnPosition property instead." &
              vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Function GetColumnPosition(columnNameOrUniqueIdentifier As String, Optional ByVal useUniqueIdentifierInstead As Boolean = False) As Integer Implements IWbs.GetColumnPosition
        underlyingEstimate.WbsFieldsRepository.AdaptFieldsPositions(-1)
        For Each fld In If(GetFieldsByPartialMnemonicOrNumericId(columnNameOrUniqueIdentifier, useUniqueIdentifierInstead), New List(Of QDAPI.WbsField))
            Return fld.Formatting.ColumnPosition - 26
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Needs the workbook loaded by Refresh. Scans sheet columns 26 to 255, comparing row 7 in name
    ''' mode and row 1 in identifier mode. Returns the sheet column, or -1 for a blank name or no
    ''' match.
    ''' </summary>
    Private Function GetColumnPositionDirectlyFromSheet(ByVal columnNameOrUniqueIdentifier As String,
                                                        Optional ByVal useUniqueIdentifierInstead As Boolean = False) As Integer
        If columnNameOrUniqueIdentifier.Trim = "" Then Return -1

        Dim expandedSheet As IWorksheet = wbsSheets._WBSWorkbook.Worksheets(1)
        Dim CurrColumn As Integer
        For CurrColumn = 26 To 255
            Dim IsColumnTheExpected As Boolean = False
            If Not useUniqueIdentifierInstead Then
                If expandedSheet.Cells(7, CurrColumn).Text = columnNameOrUniqueIdentifier Then IsColumnTheExpected = True
            Else
                If expandedSheet.Cells(1, CurrColumn).Text = columnNameOrUniqueIdentifier Then IsColumnTheExpected = True
            End If

            If IsColumnTheExpected Then
                Return CurrColumn
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Nonzero means True. Returns 0 on success, the exception Id for a QdvApiException and -1 for
    ''' any other error.
    ''' </summary>
    Private Function SetColumnCopyToQuantityFlagForMicroLang(ByVal ColumnID As String, ByVal CopyToQuantity As Integer, Optional ByVal ErrorMessage As String = "") As Integer Implements MicroLanguageApi.IWbsForMicroLang.SetColumnCopyToQuantityFlagForMicroLang
        Try
            SetColumnCopyToQuantityFlag(ColumnID, CopyToQuantity <> 0)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            SetGlobalErrorMessageIfEmpty("SetWBSColumnCopyToQuantityFlag", ErrorMessage)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            SetGlobalErrorMessageIfEmpty("SetWBSColumnCopyToQuantityFlag", ErrorMessage)
            Return -1
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Sets setting for the visible mode of a given column.
    ''' </summary>
    ''' <param name="ColumnID">the name or the ID of the column</param>
    ''' <param name="VisibleInEstimate">If True, the column is visible in the estimation mode</param>
    ''' <param name="VisibleInProgress">If True, the column is visible in the progress modes</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsField.VisibleInEstimate and Qdv.UserApi.Fields.IWbsField.VisibleInProgress properties instead." &
              vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Sub SetColumnVisibleMode(ByVal ColumnID As String, ByVal VisibleInEstimate As Boolean, ByVal VisibleInProgress As Boolean) Implements IWbs.SetColumnVisibleMode
        EnsureEstimateVersionIsEditable(Version)

        Try
            Dim field As QDAPI.WbsField = Nothing

            Dim fieldNumericId As Integer
            ' Same lookup as SetColumnCopyToQuantityFlag: numeric ID first, then mnemonic. A miss
            ' ends as QdvApiException 10600.
            If IsNumeric(ColumnID) AndAlso Integer.TryParse(ColumnID, fieldNumericId) Then
                field = underlyingEstimate.WbsFieldsRepository.GetField(fieldNumericId)
            End If

            ' if we have not retrieved the field yet == input was not a number, try to look it up by mnemonic
            If field Is Nothing Then
                field = underlyingEstimate.WbsFieldsRepository.GetFieldByMnemonic(ColumnID)
            End If

            ' check that we have found some field
            If field Is Nothing Then
                Throw New ArgumentException("SetColumnVisibleMode must refer to a valid free column!")
            End If

            field.VisibleInEstimate = VisibleInEstimate
            field.VisibleInProgress = VisibleInProgress
            underlyingEstimate.WbsFieldsRepository.UpdateField(field, "Admin", QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.AllowJustCosmeticChanges)

            underlyingEstimate.WbsFieldsRepository.RepaintWbsWithChanges()
        Catch ex As Exception
            Dim errorId As Integer = 10600
            Dim errorMessage As String = "Failed to set visible mode flags to WBS column: " & ex.Message
            SetGlobalErrorMessageIfEmpty("SetColumnVisibleMode", errorMessage)
            Throw New QdvApiException(errorMessage, errorId, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Nonzero flags mean True. The return codes are the same as in
    ''' SetColumnCopyToQuantityFlagForMicroLang.
    ''' </summary>
    Private Function SetColumnVisibleModeForMicroLang(ByVal ColumnID As String, ByVal VisibleInEstimate As Integer, ByVal VisibleInProgress As Integer, Optional ByVal ErrorMessage As String = "") As Integer Implements MicroLanguageApi.IWbsForMicroLang.SetColumnVisibleModeForMicroLang
        Try
            SetColumnVisibleMode(ColumnID, VisibleInEstimate <> 0, VisibleInProgress <> 0)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            SetGlobalErrorMessageIfEmpty("SetWBSColumnVisibleMode", ErrorMessage)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            SetGlobalErrorMessageIfEmpty("SetWBSColumnVisibleMode", ErrorMessage)
            Return -1
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Returns the column header of the given mnemonic.
    ''' It returns a nothing ColumnHeader in case the Mnemonic does not exist.
    ''' </summary>
    ''' <param name="FieldMnemonic">the name of the column to be retrieved</param>
    ''' <returns>The column header</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsField.FieldName and Qdv.UserApi.Fields.IWbsField.SubHeader instead." &
              vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Function GetColumnHeading(ByVal FieldMnemonic As String) As ColumnHeading Implements IWbs.GetColumnHeading
        ' DisplayedName comes from SubHeader and ParentName from FieldName, both evaluated as
        ' localized formulas. An unknown mnemonic returns Nothing.
        Dim fld As QDAPI.WbsField = underlyingEstimate.WbsFieldsRepository.GetFieldByMnemonic(FieldMnemonic)
        If fld Is Nothing Then Return Nothing

        Return New ColumnHeading() With {
            .ColumnIdentifierNumber = fld.NumericID,
            .DisplayedName = underlyingEstimate.WbsFieldsRepository.EvaluateLocalizedFormula(fld.SubHeader),
            .ParentName = underlyingEstimate.WbsFieldsRepository.EvaluateLocalizedFormula(fld.FieldName)
        }
    End Function

    ''' <summary>
    ''' Sets the title of a given column of the WBS
    ''' </summary>
    ''' <param name="ColumnName">the name of the column</param>
    ''' <param name="Title">title to be printed in the WBS</param>
    ''' <param name="WhichRow">where to place the title: on the same row where the column name is (TitlePositionPrimaryRow) or on the row where the unit is (TitlePositionSecondaryRow)</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.Fields.IWbsField.FieldName and Qdv.UserApi.Fields.IWbsField.SubHeader instead." & vbCrLf &
              "This is a newer and more flexible API that was introduced in QDV 7.18.655. " &
              "Access the WBS fields via Qdv.UserApi.IEstimate.WbsFieldsRepository property.")>
    Public Sub SetColumnTitle(ByVal ColumnName As String, ByVal Title As String, ByVal WhichRow As Ixdaza.UserApi.WbsTitleRowPosition) Implements IWbs.SetColumnTitle
        EnsureEstimateVersionIsEditable(Version)

        Dim msg As String
        Dim errId As Integer

        Dim fld As QDAPI.WbsField = underlyingEstimate.WbsFieldsRepository.GetFieldByMnemonic(ColumnName)
        ' A missing column raises error 3 before the Try, so it is not rewrapped as error 18.
        If fld Is Nothing Then
            msg = "Column identifier doesn't exist in WBS! Check at: " & ColumnName
            errId = 3
            SetGlobalErrorMessageIfEmpty("SetWBSColumnTitle", msg)
            Throw New QdvApiException(msg, errId)
        End If

        Try
            ' Any value other than FirstRow writes the sub-header.
            If WhichRow = WbsTitleRowPosition.FirstRow Then
                fld.FieldName = Title
            Else
                fld.SubHeader = Title
            End If
            underlyingEstimate.WbsFieldsRepository.UpdateField(fld, "Admin", QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.AllowJustCosmeticChanges)
            underlyingEstimate.WbsFieldsRepository.RepaintWbsWithChanges()
        Catch ex As Exception
            msg = "Cannot write title to WBS! Check at: " & ColumnName & vbCrLf & ex.Message
            errId = 18
            SetGlobalErrorMessageIfEmpty("SetWBSColumnTitle", msg)
            Throw New QdvApiException(msg, errId, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Case-insensitive. Covers the eight structural built-ins and the cost, incidence and
    ''' selling-price built-ins listed.
    ''' </summary>
    Friend Function IsSystemColumn(ByVal Mnemonic As String) As Boolean
        Select Case Mnemonic.ToLower
            Case "WBS_HexIndex".ToLower,
                 "WBS_IsATask".ToLower,
                 "WBS_Level".ToLower,
                 "WBS_ByTotal".ToLower,
                 "WBS_IsOptional".ToLower,
                 "WBS_IsForced".ToLower,
                 "WBS_OrdinalPosition".ToLower,
                 "WBS_RowWithTotal".ToLower,
                 "WBS_CostTotal".ToLower,
                 "WBS_Incidence".ToLower,
                 "WBS_SellingPriceBeforeCoeffPerUnit".ToLower,
                 "WBS_SellingPriceBeforeCoeffTotal".ToLower,
                 "WBS_ResultingFactor".ToLower,
                 "WBS_SellingPricePerunit".ToLower,
                 "WBS_SellingPriceTotal".ToLower,
                 "WBS_Incidence2".ToLower,
                 "WBS_CalculatedSellingPricePerUnit".ToLower,
                 "WBS_CalculatedSellingPriceTotal".ToLower
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Sets the given value to all the lines of the given column of the WBS.
    ''' In case some of the WBS lines are tasks and other are chapters, the way to write in chapters is managed by the parameter WriteWhereForBranches
    ''' </summary>
    ''' <param name="ColumnName">the name or the ID of the column to be set</param>
    ''' <param name="Value">Value to be written in the lines of the WBS. This is an object: could be a string or a number</param>
    ''' <param name="WriteToBranchesToo">If false, it is tried to write value ONLY in the WBS Task lines</param>
    ''' <param name="WriteWhereForBranches">Defines where to write a value in a chapter if the line of the Wbs is a chapter</param>
    ''' <remarks></remarks>
    Public Sub SetValueToWholeColumn(ByVal ColumnName As String,
                                     ByVal Value As Object,
                                     Optional ByVal WriteToBranchesToo As Boolean = True,
                                     Optional ByVal WriteWhereForBranches As PositionInWbsBranch = PositionInWbsBranch.InTheHead) Implements IWbs.SetValueToWholeColumn
        EnsureEstimateVersionIsEditable(Version)

        ' Hex ids come from the cached WbsTbl, and the root is skipped. Ids without a cached task
        ' are skipped silently. The first failing write aborts, and earlier writes stay.
        Dim hexidListForScope As List(Of String) = GetHexIDForScope("", WriteToBranchesToo)
        For Each HexID As String In hexidListForScope
            If HexID = Root.HexID Then Continue For
            Dim CurrTask As ITask = GetTask(HexID)
            If CurrTask IsNot Nothing Then
                Try
                    CurrTask.SetFieldValue(ColumnName, Value, WriteWhereForBranches)
                Catch ex As Exception
                    Dim errorMessage As String = "Cannot set value globally to WBS column Check at: " & ColumnName & " " & ex.Message
                    Dim errorId As Integer = 23
                    SetGlobalErrorMessageIfEmpty("SetValueToWholeColumn", errorMessage)
                    Throw New QdvApiException(errorMessage, errorId, ex)
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' alsoBranches defaults to 0 here, so only tasks are written, unlike the public method. Errors
    ''' are only recorded, never thrown.
    ''' </summary>
    Private Sub SetValueToWholeColumnForMicroLang(ByVal columnName As String, ByVal value As Object, Optional ByVal alsoBranches As Integer = 0) Implements MicroLanguageApi.IWbsForMicroLang.SetValueToWholeColumnForMicroLang
        Try
            SetValueToWholeColumn(columnName, value, alsoBranches <> 0)
        Catch ex As QdvApiException
            Dim errorMessage As String = ex.Message
            SetGlobalErrorMessageIfEmpty("SetValueToWholeWBSColumn", errorMessage)
        Catch ex As Exception
            Dim errorMessage As String = ex.Message
            SetGlobalErrorMessageIfEmpty("SetValueToWholeWBSColumn", errorMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Sum all given columns to the given destination column for all lines of the WBS.
    ''' The routine writes ONLY in the lines for which the result is not null.
    ''' In case some of the WBS lines are tasks and other are chapters, the way to write in chapters is managed by the parameter SumWhereForBranches
    ''' </summary>
    ''' <param name="ColumnNamesToSum">the names of the columns to be summed, each name separated by a semicolon</param>
    ''' <param name="TargetColumnName">the name of the destination column that will contain the result of the sum of the columns to sum</param>
    ''' <param name="SumAlsoBranches">If FALSE, the sum is done ONLY IN the task lines</param>
    ''' <param name="SumWhereForBranches">Decides if to write on the row of the Chapter/Structure, or in the row with the total, or on both the rows</param>
    ''' <remarks></remarks>
    Public Sub SumColumnsGlobally(ByVal ColumnNamesToSum As String,
                                  ByVal TargetColumnName As String,
                                  Optional ByVal SumAlsoBranches As Boolean = True,
                                  Optional ByVal SumWhereForBranches As PositionInWbsBranch = PositionInWbsBranch.InTheHead) Implements IWbs.SumColumnsGlobally
        EnsureEstimateVersionIsEditable(Version)

        ' Blank source or target names return silently, but only after the version check has
        ' passed.
        If ColumnNamesToSum.Trim = "" Then Exit Sub
        ' Split on ";" gives empty entries for "A;;B;", and those are skipped below.
        Dim columnsToSum() As String = Split(ColumnNamesToSum, ";")

        If TargetColumnName.Trim = "" Then Exit Sub

        Dim tasksToProcess As List(Of String) = GetHexIDForScope("", SumAlsoBranches)

        Try
            For Each HexID As String In tasksToProcess
                If HexID = Root.HexID Then Continue For

                Dim CurrTask As ITask = GetTask(HexID)
                If CurrTask IsNot Nothing Then
                    Dim SumOfAllColumns As Double = 0
                    For i = 0 To UBound(columnsToSum)
                        If columnsToSum(i).Trim = "" Then Continue For
                        Dim CurrValue As Object = CurrTask.GetFieldValue(columnsToSum(i), SumWhereForBranches)
                        ' A blank non-numeric value counts as 0. Any other non-numeric value makes
                        ' CDbl throw, which aborts with error 24. With A = 3 and B blank the sum
                        ' is 3.
                        If Not IsNumeric(CurrValue) AndAlso CStr(CurrValue).Trim = "" Then CurrValue = 0
                        Dim CurrNumericValue As Double = 0
                        CurrNumericValue = CDbl(CurrValue)
                        SumOfAllColumns += CurrNumericValue
                    Next
                    ' Every processed line is written, with 0 when all sources are blank.
                    CurrTask.SetFieldValue(TargetColumnName, SumOfAllColumns, SumWhereForBranches)
                End If
            Next
        Catch ex As Exception
            Dim errorMessage As String = "Cannot write sum to WBS column Check at: " & TargetColumnName & " " & ex.Message
            Dim errorId As Integer = 24
            SetGlobalErrorMessageIfEmpty("SumColumnsGlobally", ex.Message)
            Throw New QdvApiException(errorMessage, errorId, ex)
        End Try

    End Sub


    ''' <summary>
    ''' Copies the content of a whole column into another, for the whole WBS lines.
    ''' In case some of the WBS lines are tasks and other are chapters, the way to write in chapters is managed by the parameter WriteWhereForBranches
    ''' </summary>
    ''' <param name="SourceColumnName">Name of the column to be copied</param>
    ''' <param name="TargetColumnName">Name of the target column in wich copy the contents to</param>
    ''' <param name="WriteToBranchesToo">If False, the value is NOT COPIED in the branches headers</param>
    ''' <param name="WriteWhereForBranches">Decides if to write on the row of the Chapter/Structure, or in the row with the total, or on both the rows</param>
    ''' <remarks></remarks>
    Public Sub CopyWholeColumnValues(ByVal SourceColumnName As String,
                                     ByVal TargetColumnName As String,
                                     Optional ByVal WriteToBranchesToo As Boolean = True,
                                     Optional ByVal WriteWhereForBranches As PositionInWbsBranch = PositionInWbsBranch.InTheHead) Implements IWbs.CopyWholeColumnValues
        EnsureEstimateVersionIsEditable(Version)

        'this routine makes 2 runs on all estimate
        'the first run (1) reads data
        'the second run (2) writes data
        '(1) because you could have copy of one into other and I want to avoid to read modified values
        Dim HexIDList As List(Of String) = GetHexIDForScope("", WriteToBranchesToo)
        ' Keyed by hex id. All values are read before any is written, so overlapping source and
        ' target columns see only the original values.
        Dim InfoRead As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

        For Each HexID As String In HexIDList
            If HexID = Root.HexID Then Continue For
            Dim CurrTask As ITask = GetTask(HexID)
            If CurrTask IsNot Nothing Then
                Dim CurrValue As Object
                Try
                    ' Always reads the head position, whatever WriteWhereForBranches says about
                    ' writing.
                    CurrValue = CurrTask.GetFieldValue(SourceColumnName, PositionInWbsBranch.InTheHead)
                Catch ex As Exception
                    Dim errorMessage As String = "Cannot read globally from WBS column Check at: " & SourceColumnName & " " & ex.Message
                    Dim errorId As Integer = 231
                    SetGlobalErrorMessageIfEmpty("CopyWholeColumnValues", ex.Message)
                    Throw New QdvApiException(errorMessage, errorId, ex)
                End Try
                InfoRead.Add(HexID, CurrValue)
            End If
        Next

        For Each CurrInfo As KeyValuePair(Of String, Object) In InfoRead
            Try
                GetTask(CurrInfo.Key).SetFieldValue(TargetColumnName, CurrInfo.Value, WriteWhereForBranches)
            Catch ex As Exception
                Dim errorMessage As String = "Cannot write globally to WBS column Check at: " & TargetColumnName & " " & ex.Message
                Dim errorId As Integer = 232
                SetGlobalErrorMessageIfEmpty("CopyWholeColumnValues", ex.Message)
                Throw New QdvApiException(errorMessage, errorId, ex)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' WriteToBranches maps as follows: 0 = tasks only, 1 = branches written in both places, 2 =
    ''' branches written in the total row, and any other value is treated like 0.
    ''' </summary>
    Private Sub CopyWholeColumnValuesForMicroLanguage(ByVal SourceColumnName As String, ByVal TargetColumnName As String, Optional ByVal WriteToBranches As Integer = 0) Implements MicroLanguageApi.IWbsForMicroLang.CopyWholeColumnValuesForMicroLanguage
        Dim WhereForBranchTotals As PositionInWbsBranch = PositionInWbsBranch.InTheHead
        Dim WriteToBranchTotals As Boolean = True
        If WriteToBranches = 0 Then
            WriteToBranchTotals = False
            WhereForBranchTotals = PositionInWbsBranch.InTheHead
        ElseIf WriteToBranches = 1 Then
            WhereForBranchTotals = PositionInWbsBranch.InBoth
        ElseIf WriteToBranches = 2 Then
            WhereForBranchTotals = PositionInWbsBranch.InTheRow
        Else
            WriteToBranchTotals = False
            WhereForBranchTotals = PositionInWbsBranch.InTheHead
        End If

        Try
            CopyWholeColumnValues(SourceColumnName, TargetColumnName, WriteToBranchTotals, WhereForBranchTotals)
        Catch ex As QdvApiException
            Dim ErrorMessage As String = ex.Message
            SetGlobalErrorMessageIfEmpty("CopyWholeWBSColumnValues", ErrorMessage)
        Catch ex As Exception
            Dim ErrorMessage As String = ex.Message
            SetGlobalErrorMessageIfEmpty("CopyWholeWBSColumnValues", ErrorMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new sub-task under the task "ParentTask".
    ''' The new task will be the first subtask of the parent task and will be named 0.0.0.0.0.0.0.
    ''' </summary>
    ''' <param name="ParentTask">task that will be the parent of the new created sub-task</param>
    ''' <returns>returns the new sub-task</returns>
    ''' <remarks></remarks>
    Public Function CreateNewSubTask(ParentTask As ITask) As ITask Implements IWbs.CreateNewSubTask
        EnsureEstimateVersionIsEditable(Version)
        ValidateTask(ParentTask)

        Dim ResultingTask As ITask = Nothing
        Try
            Dim ResultingHexID As String = ""
            ' The cached WbsTbl is not cleared here, so scope queries keep returning the earlier
            ' rows until UpdateTaskTree or Refresh. The new task is only placed in the in-memory
            ' tree, as the first child.
            ResultingHexID = underlyingEstimate.CreateNewSubTask(ParentTask.HexID, True)
            ' A cached valid task with this id is reused.
            ResultingTask = GetOrCreateTask(ResultingHexID, ParentTask)

            ParentTask.SubTasks.Insert(0, ResultingTask)
        Catch ex As Exception
            Dim errMsg As String = "Failed to create new sub-task: " & ex.Message
            SetGlobalErrorMessageIfEmpty("CreateNewSubTask", errMsg)
            Throw New QdvApiException(errMsg, ErrorIDs.FailedToCreateNewSubTask, ex)
        End Try
        Return ResultingTask
    End Function

    ''' <summary>
    ''' Creates a new task located after the specified task.
    ''' </summary>
    ''' <param name="FromTask">the task after which a blank task will be inserted</param>
    ''' <returns>returns the new task</returns>
    ''' <remarks></remarks>
    Public Function CreateNewTask(FromTask As ITask) As ITask Implements IWbs.CreateNewTask
        EnsureEstimateVersionIsEditable(Version)
        ValidateTask(FromTask)

        Dim ResultingTask As ITask = Nothing
        Try
            Dim ResultingHexID As String = ""
            ResultingHexID = underlyingEstimate.CreateNewTask(FromTask.HexID, True)
            ' FromTask.ParentTask is Nothing for the root, so creating a task after the root fails
            ' and is reported as 10407.
            ResultingTask = GetOrCreateTask(ResultingHexID, FromTask.ParentTask)

            ' Insert the new task into the parent's subtask hierarchy
            Dim idxOfFromTask As Integer = FromTask.ParentTask.SubTasks.IndexOf(FromTask)
            FromTask.ParentTask.SubTasks.Insert(idxOfFromTask + 1, ResultingTask)
        Catch ex As Exception
            Dim errMsg As String = "Failed to create new task: " & ex.Message
            SetGlobalErrorMessageIfEmpty("CreateNewTask", errMsg)
            Throw New QdvApiException(errMsg, ErrorIDs.FailedToCreateNewTask, ex)
        End Try
        Return ResultingTask
    End Function

    ''' <summary>
    ''' Copies the branch starting from the task passed as parameter in the operative clipboard.
    ''' </summary>
    ''' <param name="task">the branch task</param>
    ''' <remarks></remarks>
    Public Sub CopyBranch(task As ITask) Implements IWbs.CopyBranch
        EnsureEstimateVersionIsEditable(Version)
        ValidateTask(task)

        Try
            ' Error 30217 becomes NotSupportedException and every other failure becomes 10411.
            underlyingEstimate.CopyBranch(task.HexID)
        Catch ex As QDAPI.QDAPIException
            If ex.ErrorNumber = 30217 Then  'errMsgOnlyInMacro
                Throw New NotSupportedException("This method cannot be called from an external client, only from a macro.")
            Else
                Throw New QdvApiException("Failed to copy the task: " & ex.Message, ErrorIDs.FailedToCopyTask, ex)
            End If
        Catch ex As Exception
            Throw New QdvApiException("Failed to copy the task: " & ex.Message, ErrorIDs.FailedToCopyTask, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pastes the content of the operative clipboard as branch of the specified task.
    ''' </summary>
    ''' <param name="pasteAfterTask">The task that will be the parent of the copied branch.</param>
    ''' <param name="pasteToNextLevel">If true, the branch will be added to the next sibling of the pasteAfterTask. Otherwise it will be added to the children of the pasteAfterTask.</param>
    ''' <returns>Returns the top task of the pasted branch.</returns>
    ''' <remarks></remarks>
    Public Function PasteBranch(pasteAfterTask As ITask, ByVal pasteToNextLevel As Boolean) As ITask Implements IWbs.PasteBranch
        EnsureEstimateVersionIsEditable(Version)
        ValidateTask(pasteAfterTask)

        Dim ResultingTask As ITask
        Dim ResultingHexID As String

        Try
            ResultingHexID = underlyingEstimate.PasteBranch(pasteAfterTask.HexID, pasteToNextLevel)

            ' Repaint the WBS
            Version.Estimate.CheckAndRepaint()

            ' The cache has to be cleared before the rebuild. The rebuild reads hex ids through
            ' GetFullData(False), which would otherwise hand back the table from before the paste
            ' and miss the pasted rows.
            ClearFullDataCache()

            ' Update all tasks and get the one which root of the branch
            RebuildTaskTreeNonDestructively()
            ' Nothing if the returned id is not in the rebuilt tree.
            ResultingTask = GetTask(ResultingHexID)

        Catch ex As QDAPI.QDAPIException
            If ex.ErrorNumber = 30217 Then  'errMsgOnlyInMacro
                Throw New NotSupportedException("This method cannot be called from an external client, only from a macro.")
            Else
                Throw New QdvApiException("Failed to paste the task: " & ex.Message, ErrorIDs.FailedToPasteTask, ex)
            End If
        Catch ex As Exception
            Throw New QdvApiException("Failed to paste the task: " & ex.Message, ErrorIDs.FailedToPasteTask, ex)
        End Try

        Return ResultingTask
    End Function

    ''' <summary>
    ''' Pastes the content of the operative clipboard as branch of the specified task and returns hex id of the root of the pasted branch.
    ''' </summary>
    ''' <param name="pasteAfterTaskHexId">The task hex id that will be the parent of the copied branch.</param>
    ''' <param name="pasteToNextLevel">If true, the branch will be added to the next sibling of the pasteAfterTask. Otherwise it will be added to the children of the pasteAfterTask.</param>
    ''' <returns>Hex Id of the root of pasted branch.</returns>
    Public Function PasteBranchWithoutRefresh(ByVal pasteAfterTaskHexId As String, ByVal pasteToNextLevel As Boolean) As String Implements IWbs.PasteBranchWithoutRefresh
        ' Leaves the task tree and caches untouched. Call UpdateTaskTree after a series of pastes
        ' so the new tasks appear.
        EnsureEstimateVersionIsEditable(Version)

        Try
            Return underlyingEstimate.PasteBranch(pasteAfterTaskHexId, pasteToNextLevel)
        Catch ex As QDAPI.QDAPIException
            If ex.ErrorNumber = 30217 Then  'errMsgOnlyInMacro
                Throw New NotSupportedException("This method cannot be called from an external client, only from a macro.")
            Else
                Throw New QdvApiException("Failed to paste the task: " & ex.Message, ErrorIDs.FailedToPasteTask, ex)
            End If
        Catch ex As Exception
            Throw New QdvApiException("Failed to paste the task: " & ex.Message, ErrorIDs.FailedToPasteTask, ex)
        End Try
    End Function

    ''' <summary>
    ''' Same order as PasteBranch: repaint, drop the cached table, then rebuild from it.
    ''' </summary>
    Public Sub UpdateTaskTree() Implements IWbs.UpdateTaskTree
        ' Repaint the WBS
        Version.Estimate.CheckAndRepaint()

        ClearFullDataCache()
        RebuildTaskTreeNonDestructively()
    End Sub

    Private Sub ValidateTask(task As ITask)
        ' Called before any task is passed to the underlying estimate.
        If task.Kind = TaskKind.Invalid Then Throw New InvalidOperationException("The task is invalid (probably deleted).")
    End Sub

#End Region

#Region "IWbs Methods used internally"
    ''' <summary>
    ''' Reuses the cached object for a hex id so callers keep the same instance across rebuilds. A
    ''' cached task whose Kind is Invalid is dropped and replaced. When a valid task is reused,
    ''' parentTask is not applied to it.
    ''' </summary>
    Private Function GetOrCreateTask(ByVal hexId As String, ByVal parentTask As ITask) As ITask
        Dim result As ITask = Nothing
        If AllTasks.TryGetValue(hexId, result) Then
            ' We already have such task. Check that it's not an invalid task.
            If result.Kind = TaskKind.Invalid Then
                AllTasks.Remove(hexId)
            Else
                Return result
            End If
        End If

        result = New Task(Me, hexId, parentTask, underlyingEstimate, apiEstimate, wbsSheets)
        AllTasks(hexId) = result
        Return result
    End Function

    ''' <summary>
    ''' Retrieves a task with the given hex ID.
    ''' </summary>
    ''' <param name="hexId">the hex ID of the task</param>
    ''' <returns>returns the task if it exists in the WBS, Nothing otherwise</returns>
    Public Function GetTask(ByVal hexId As String) As ITask Implements IWbs.GetTask
        ' Never creates a task. Returns Nothing for unknown or invalidated ids, and drops
        ' invalidated ones from the cache.
        Dim result As ITask = Nothing
        If AllTasks.TryGetValue(hexId, result) Then
            ' We already have such task. Check that it's not an invalid task.
            If result.Kind = TaskKind.Invalid Then
                AllTasks.Remove(hexId)
            Else
                Return result
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Retrieves a task with the given unique identifier.
    ''' </summary>
    ''' <param name="guid">the guid of the task</param>
    ''' <returns>returns the task if it exists in the WBS, Nothing otherwise</returns>
    Public Function GetTaskByGuid(ByVal guid As String) As ITask Implements IWbs.GetTaskByGuid
        ' A linear search over the cached tasks only. A task missing from the cache is not found
        ' even if it exists in the WBS.
        Dim matchedTask = AllTasks.Values.FirstOrDefault(Function(t) t.Guid = guid)

        If matchedTask IsNot Nothing Then
            If matchedTask.Kind = TaskKind.Invalid Then
                AllTasks.Remove(matchedTask.HexID)
            Else
                Return matchedTask
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the Task attached to a given row of the WBS
    ''' </summary>
    ''' <param name="rowNumber"></param>
    ''' <param name="forExpandedSheet">If True, the row number is referred to the Worksheet in the "Expanded mode". If False, the row number is referred to the Worksheet in the "Condensed mode"</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTaskFromWorksheetRow(ByVal rowNumber As Integer, ByVal forExpandedSheet As Boolean) As ITask Implements IWbs.GetTaskFromWorksheetRow
        LicenseManager.CheckLicense()

        Dim hexId As String = GetHexIdInWbsFromRowNumber(rowNumber, forExpandedSheet)

        Return GetTask(hexId)
    End Function

    ''' <summary>
    ''' Both branches read wbsSheets._WBSWorkbook, so Refresh must have loaded it. In the condensed
    ''' sheet the row's own hex id is used. In the expanded sheet a row without a 24-character id
    ''' resolves to the nearest row above it that has one, searching no higher than row 12.
    ''' </summary>
    Private Function GetHexIdInWbsFromRowNumber(ByVal rowNumber As Integer, ByVal forExpandedSheet As Boolean) As String
        Dim result As String = ""
        Dim currentSheet As IWorksheet = Nothing
        If Not forExpandedSheet Then
            currentSheet = wbsSheets._WBSWorkbook.Worksheets(0)
            result = currentSheet.Cells(rowNumber, 220).Text
            If result.Trim.Length <> 24 Then Return ""
            Return result
        Else
            currentSheet = wbsSheets._WBSWorkbook.Worksheets(1)
            For i = rowNumber To 12 Step -1
                result = currentSheet.Cells(i, 0).Text
                If result.Trim.Length = 24 Then Return result
            Next
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Refreshes the dictionary of all tasks. Called after underlyingEstimate committed conversion of an estimate from database to memory or vice versa.
    ''' </summary>
    Private Sub RefreshAllTasks()
        ' The root is looked up in the cache by its fixed id before the cache is emptied.
        If _Root Is Nothing Then _Root = GetTask("001000000000000000000000")

        ' Only tasks reachable from Root through SubTasks are cached again, so a deleted subtree
        ' drops out.
        AllTasks.Clear()
        GetTasksInSubtreeRecursively(Root, AllTasks)
    End Sub

    Private Sub GetTasksInSubtreeRecursively(ByVal node As ITask, ByVal result As IDictionary(Of String, ITask))
        ' Add throws on a repeated hex id, so the tree must not list a task twice.
        result.Add(node.HexID, node)

        For Each subtask In node.SubTasks
            GetTasksInSubtreeRecursively(subtask, result)
        Next
    End Sub

    ''' <summary>
    ''' Clears AllTasks first, so every task object is new afterwards. The non-destructive variant
    ''' keeps the existing instances.
    ''' </summary>
    Private Sub RebuildTaskTree()
        Dim HexIDForScope As List(Of String) = GetHexIDForScope("", True)
        AllTasks.Clear()

        If HexIDForScope.Count = 0 Then Exit Sub
        _Root = GetOrCreateTask(HexIDForScope(0), Nothing)

        ' Relies on parents coming before children in the list, so GetTask can find the parent. A
        ' row whose parent is not found is skipped, and so is its whole subtree, because its
        ' children then find no parent either.
        For i = 1 To HexIDForScope.Count - 1
            Dim CurrentHexID As String = HexIDForScope(i)
            ' The parent comes from the hex id itself, not from the level column.
            Dim ParentTask As ITask = GetTask(GetParentTaskId(CurrentHexID))
            If ParentTask Is Nothing Then Continue For
            Dim ChildTask As ITask = GetOrCreateTask(CurrentHexID, ParentTask)
            ParentTask.SubTasks.Add(ChildTask)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the task tree from the underlying's Excel-based project info and cleans up not existing tasks
    ''' </summary>
    Private Sub RebuildTaskTreeNonDestructively()
        Dim HexIDForScope = GetHexIDForScope("", True)

        ' Mark all existing tasks as "no subtasks" - from the underlying's Excel-based project info, 
        ' SubTasks and ParentTask properties of a Task will be filled properly for each existing Task object
        For Each existingTask In AllTasks.Values
            ' Task objects are kept and only their SubTasks are emptied, so references held
            ' outside stay valid. The loop below refills the children in sheet order.
            existingTask.SubTasks.Clear()
        Next

        If HexIDForScope.Count > 0 Then
            ' The first id in table order becomes the root.
            _Root = GetOrCreateTask(HexIDForScope(0), Nothing)

            For i = 1 To HexIDForScope.Count - 1
                Dim CurrentHexID As String = HexIDForScope(i)
                Dim ParentTask As ITask = GetTask(GetParentTaskId(CurrentHexID))
                ' An orphan is skipped, and with it its descendants.
                If ParentTask Is Nothing Then Continue For
                Dim ChildTask As ITask = GetOrCreateTask(CurrentHexID, ParentTask)
                ParentTask.SubTasks.Add(ChildTask)
            Next
        End If

        ' After this point, all in-memory tasks that do not exist in the underlying's Excel-based project info 
        ' and thus have been found not modified during rebuilding are stale (deleted in the old version but hold by reference in some outer code) - clean it up
        Dim tasksToRemove As New List(Of ITask)
        For Each existingTask In AllTasks.Values
            If Not HexIDForScope.Contains(existingTask.HexID) Then
                tasksToRemove.Add(existingTask)
            End If
        Next

        For Each staleTask In tasksToRemove
            AllTasks.Remove(staleTask.HexID)
        Next
    End Sub

    ''' <summary>
    ''' A hex id is eight 3-character groups. The parent is found by zeroing the last group that is
    ''' not "000". For example "001002003000000000000000" gives "001002000000000000000000", which
    ''' gives "001000000000000000000000", the root, which gives "". Ids shorter than 24 characters
    ''' make Substring throw.
    ''' </summary>
    Private Function GetParentTaskId(ByVal subTaskId As String) As String
        ' The root is checked first, because zeroing its only non-zero group would give a
        ' different id instead of "".
        If subTaskId = "001000000000000000000000" Then Return ""
        For i = 7 To 0 Step -1
            If subTaskId.Substring(i * 3, 3) <> "000" Then
                ' Clean the last numerical index
                Dim hexId As New System.Text.StringBuilder(subTaskId)
                hexId(i * 3) = "0"c
                hexId(i * 3 + 1) = "0"c
                hexId(i * 3 + 2) = "0"c

                Return hexId.ToString
            End If
        Next
        Return ""
    End Function

    Public Function GetCellValueFromWorkbook(ByVal WorksheetName As String, ByVal RangeReference As String) As Object Implements IWbs.GetCellValueFromWorkbook
        LicenseManager.CheckLicense()
        Return GetCellValueFromWorkbookInternal(WorksheetName, 0, 0, RangeReference)
    End Function

    ''' <summary>
    ''' Row and column numbers are zero-based, as in SpreadsheetGear.
    ''' </summary>
    Public Function GetCellValueFromWorkbook(ByVal WorksheetName As String, ByVal RowNumber As Integer, ByVal ColumnNumber As Integer) As Object Implements IWbs.GetCellValueFromWorkbook
        LicenseManager.CheckLicense()
        Return GetCellValueFromWorkbookInternal(WorksheetName, RowNumber, ColumnNumber, "")
    End Function

    Private Function GetCellValueFromWorkbookInternal(ByVal WorksheetName As String, ByVal RowNumber As Integer, ByVal ColumnNumber As Integer, ByVal RangeReference As String) As Object
        Dim WorkBookName As String = ""
        Try
            WorkBookName = "WBS Workbook"
            If RangeReference <> "" Then
                ' A merged cell yields the value of the top-left cell of its merge area. The
                ' workbook is fetched again for each call rather than taken from wbsSheets.
                Return underlyingEstimate.GetWBSWorkbook(Version.Version).Worksheets.Item(WorksheetName).Range(RangeReference).MergeArea.Cells.Item(0, 0).Value
            Else
                Return underlyingEstimate.GetWBSWorkbook(Version.Version).Worksheets.Item(WorksheetName).Range(RowNumber, ColumnNumber).MergeArea.Cells.Item(0, 0).Value
            End If
        Catch
            SetGlobalErrorMessageIfEmpty("GetCellValueFromWorkbook", String.Format("Cannot get workbook: {0}!", WorkBookName))
            Return Nothing
        End Try
    End Function

    Public Sub RemoveAllLinks(ByVal CopyContentsToLinkedTasks As Boolean) Implements IWbs.RemoveAllLinks
        Try
            EnsureEstimateVersionIsEditable(Version)

            ' Errors, including a non-editable version, are only recorded.
            underlyingEstimate.DeleteAllLinks(CopyContentsToLinkedTasks)
            underlyingEstimate.MustReindex = True
        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty("RemoveAllLinks", "Cannot remove all links " & ex.Message)
        End Try
    End Sub

    Public Sub CreateLink(ByVal parentTask As ITask, ByVal childTask As ITask, ByVal recalculate As Boolean) Implements IWbs.CreateLink
        EnsureEstimateVersionIsEditable(Version)
        ValidateTask(parentTask)
        ValidateTask(childTask)

        ' check that the child task has no linked parent
        If GetLinkParentTask(childTask) IsNot Nothing Then
            Throw New QdvApiException("Cannot create link between two tasks. The child task is already linked to some parent task.", ErrorIDs.CannotCreateTaskLink)
        End If

        Try
            If Not underlyingEstimate.LinkTasks(parentTask.HexID, childTask.HexID, recalculate) Then
                Throw New QdvApiException("Cannot create link between two tasks.", ErrorIDs.CannotCreateTaskLink)
            End If
        Catch ex As QdvApiException
            ' Exceptions raised above are rethrown unchanged so they are not wrapped twice.
            Throw
        Catch ex As Exception
            Throw New QdvApiException(ex.Message, ErrorIDs.CannotCreateTaskLink, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the link for the given task.
    ''' BOQLinkedToExtLibrary field is also nullified when link is deleted.
    ''' </summary>
    ''' <param name="task">Task to be unlinked from its parent task</param>
    ''' <param name="newParent">Optional parameter of new parent for the given task.
    ''' If equals to Nothing then copy all data to the estimate.
    ''' If set to task itself then copy task's data to minutes of the parent(s)</param>
    ''' <returns>parent task of the task or Nothing in case of error.</returns>
    Public Function DeleteLink(ByVal task As ITask, ByVal newParent As ITask) As ITask Implements IWbs.DeleteLink
        EnsureEstimateVersionIsEditable(Version)
        ValidateTask(task)

        Dim parentHexId As String = ""
        If newParent IsNot Nothing Then
            ValidateTask(newParent)
            parentHexId = newParent.HexID
        End If

        ' An empty parent id is passed when newParent is Nothing. Exceptions from the underlying
        ' call are not wrapped here.
        parentHexId = underlyingEstimate.DeleteLink(task.HexID, parentHexId)

        Dim parentTask As ITask = Nothing
        If Not String.IsNullOrEmpty(parentHexId) Then
            parentTask = GetTask(parentHexId)
        End If

        Return parentTask
    End Function

    ''' <summary>
    ''' Get parent task of a given linked task.
    ''' </summary>
    ''' <param name="childTask">Linked task to get its parent from</param>
    ''' <returns>Parent task or Nothing in case of error or if the task is not linked.</returns>
    Public Function GetLinkParentTask(childTask As ITask) As ITask Implements IWbs.GetLinkParentTask

        Try
            Dim parentHexId As String
            Dim fieldNames As New List(Of String)({"BOQLinkedToParent"})

            Dim fieldValues As Dictionary(Of String, Object) = childTask.GetFieldsValuesFromDb(fieldNames)

            Dim oParentHexId As Object = Nothing
            If fieldValues.TryGetValue("BOQLinkedToParent", oParentHexId) _
                AndAlso oParentHexId IsNot Nothing Then
                parentHexId = oParentHexId.ToString

                ' A stored parent equal to the task's own hex id means the task is not linked. Any
                ' error also gives Nothing.
                If parentHexId <> childTask.HexID Then
                    Return GetTask(parentHexId)
                End If
            End If
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

#End Region

    Public Function GetFullData(ByVal forceRefresh As Boolean, Optional ByVal totalsLocation As LocationOfTotals = LocationOfTotals.Visible) As DataTable Implements IWbs.GetFullData
        Try
            Dim ErrorMessage As String = ""

            If WbsTbl Is Nothing OrElse forceRefresh Then
                ' Clear caches
                WbsTbl = GetDataForWBS(ColumnMappings, ErrorMessage, totalsLocation)
                WbsTblTotalsLocation = totalsLocation

                ' Retrieve root of the estimate and ensure that root was fully loaded (_Root is updated with a new task)
                If WbsTbl IsNot Nothing Then
                    ' Reading Root cannot recurse here. WbsTbl is already set, so the rebuild's
                    ' GetHexIDForScope gets this same table from GetFullData(False). Setting
                    ' WbsTbl also reset _Root, which is what makes the getter rebuild.
                    Dim dummy = Root
                End If
            End If

            Return WbsTbl

        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty("GetFullDataForWBS", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clears minutes data cache belonged to tasks.
    ''' </summary>
    Friend Sub ClearFullDataCache()
        ' Assigning WbsTbl also resets _Root. Task objects stay in AllTasks and only their minute
        ' caches are cleared.
        WbsTbl = Nothing

        For Each currentTask As ITask In AllTasks.Values
            Dim ts = TryCast(currentTask, Task)
            If ts IsNot Nothing Then
                ts.ClearMinuteDataCache()
            End If
        Next
        MinutesRawDataCache = Nothing

    End Sub

    Private Function GetDataForWBS(ByVal fieldsToRetrieve As IList(Of IColumnMapping), ByRef ErrorMessage As String, totalsLocation As LocationOfTotals) As DataTable
        Dim currentPositionOrdinal As Integer = 1
        ErrorMessage = ""
        Dim WbsWbook As IWorkbook = GetWbsWbook(ErrorMessage)
        ' Both the message and the workbook are checked, because either alone can signal that
        ' there is no workbook.
        If ErrorMessage <> "" OrElse WbsWbook Is Nothing Then Return Nothing

        Dim dtResult As New DataTable

        ' Reserve field "WBS_Guid" in result datatable
        fieldsToRetrieve = New List(Of IColumnMapping)(fieldsToRetrieve) ' prevents changes of original collection of mappings

        ' When WBS_Guid is missing it is appended after all other mappings, so the index-based
        ' positions 0 to 7 are not shifted.
        Dim mapping = fieldsToRetrieve.FirstOrDefault(Function(f) f.Mnemonic.Equals("WBS_Guid", StringComparison.InvariantCultureIgnoreCase))

        If mapping Is Nothing Then
            mapping = New QDVAPIFunctions.Mapping() With {
                .PrivateFieldMnemonic = "WBS_Guid",
                .PrivateFieldDisplayedName = "",
                .PrivateFieldType = TypeOfField.TypeString,
                .ColPosInExpanded = -1
            }
            fieldsToRetrieve.Add(mapping)
        End If

        ' The list was copied shallowly. When ColumnMappings already holds a WBS_Guid mapping,
        ' that shared mapping object is switched to IncludedForReading here too.
        mapping.IncludedForReading = True

        For i = 0 To fieldsToRetrieve.Count - 1
            If fieldsToRetrieve(i).IncludedForReading = True Then

                Dim ColDt As DataColumn = Nothing
                ColDt = New DataColumn(fieldsToRetrieve(i).Mnemonic)
                ColDt.Caption = fieldsToRetrieve(i).DisplayName
                ' Number fields become Double and text fields String. Every other type, dates
                ' included, becomes DateTime.
                If fieldsToRetrieve(i).FieldType = TypeOfField.TypeNumber Then
                    ColDt.DataType = Type.GetType("System.Double")
                ElseIf fieldsToRetrieve(i).FieldType = TypeOfField.TypeString Then
                    ColDt.DataType = Type.GetType("System.String")
                Else
                    ColDt.DataType = Type.GetType("System.DateTime")
                End If
                dtResult.Columns.Add(ColDt)
            End If
        Next

        Dim additionalFieldsFromDB As IDictionary(Of String, QDAPI.Estimate.TaskInfo) = GetAdditionalWbsDataFromDb()

        Dim valuesAccessorCondensed = DirectCast(WbsWbook.Worksheets(0), SpreadsheetGear.Advanced.Cells.IValues)
        Dim valuesAccessorExpanded = DirectCast(WbsWbook.Worksheets(1), SpreadsheetGear.Advanced.Cells.IValues)
        ' Indexed by level - 1. Each slot holds the row where the open chapter at that level keeps
        ' its total, and 0 means nothing is pending. Going from a level 3 row to a level 1 row
        ' emits total rows for levels 2 and 1, in that order, clearing slots 1 and 0.
        Dim StackForTotals(8) As Integer
        Dim ActualLevel As Integer = 0


        ' Data rows start at row 2. The first empty or malformed hex id ends the scan, so rows
        ' after a gap are never read.
        For r = 2 To 65535
            If IsNothing(valuesAccessorCondensed(r, 220)) Then Exit For
            Dim CurrHexIndex As String = valuesAccessorCondensed(r, 220).Text
            If Len(Trim(CurrHexIndex)) <> 24 Then Exit For

            ' The level is derived from the hex id, not read from the level column.
            Dim CurrLevel As Integer = QDAPI.CommonFunctions.GetLevel(Trim(CurrHexIndex))

            If totalsLocation = LocationOfTotals.Visible Then
                ' Closes the chapters from ActualLevel - 1 down to the new row's level, before
                ' that row is added. Going from a level 3 row to a level 2 row closes slot 1, the
                ' level 2 chapter. Staying at the same level closes nothing.
                For StackPos = ActualLevel - 1 To CurrLevel Step -1
                    AddRowToWBSDataTable(StackForTotals, "", totalsLocation, fieldsToRetrieve, 0, valuesAccessorCondensed, valuesAccessorExpanded, additionalFieldsFromDB, dtResult, StackForTotals(StackPos - 1), currentPositionOrdinal)
                    StackForTotals(StackPos - 1) = 0
                Next
            End If

            AddRowToWBSDataTable(StackForTotals, CurrHexIndex, totalsLocation, fieldsToRetrieve, r, valuesAccessorCondensed, valuesAccessorExpanded, additionalFieldsFromDB, dtResult, -1, currentPositionOrdinal)
            ActualLevel = CurrLevel
        Next

        If totalsLocation = LocationOfTotals.Visible Then
            ' At the end every chapter still open from ActualLevel - 1 down to level 1 gets its
            ' total row, deepest first.
            For StackPos = ActualLevel - 1 To 1 Step -1
                AddRowToWBSDataTable(StackForTotals, "", totalsLocation, fieldsToRetrieve, 0, valuesAccessorCondensed, valuesAccessorExpanded, additionalFieldsFromDB, dtResult, StackForTotals(StackPos - 1), currentPositionOrdinal)
                StackForTotals(StackPos - 1) = 0
            Next
        End If

        Return dtResult
    End Function

    ''' <summary>
    ''' Returns dictionary of tasks' additional info from "BoQ" table in database where hex ID of the task is a key.
    ''' </summary>
    ''' <returns>Dictionary where key is hex ID of the task and value is QDAPI.Estimate.TaskInfo instance. Return value cannot be Nothing.</returns>
    Private Function GetAdditionalWbsDataFromDb() As IDictionary(Of String, QDAPI.Estimate.TaskInfo)
        Dim result = New Dictionary(Of String, QDAPI.Estimate.TaskInfo)

        Dim dbReader As System.Data.Common.DbDataReader = Nothing
        Try
            Dim fieldName As String = "BOQGuid"
            ' Only rows of this version are read. Add throws if the table holds a hex index twice.
            ' The reader is closed in Finally even when this fails.
            dbReader = underlyingEstimate.GetReader($"SELECT BOQHexIndex, {fieldName} FROM BoQ WHERE ProgressStatementItBelongs = {Version.Version}")
            While dbReader.Read
                Dim tskInfo As New QDAPI.Estimate.TaskInfo
                tskInfo.TaskMaskObject = New QDAPI.Estimate.TaskMask()

                tskInfo.TaskMaskObject.ReturnAll()
                tskInfo.TaskMaskObject.HexIndex = True
                tskInfo.TaskMaskObject.Guid = True
                tskInfo.UseTaskMask = True
                tskInfo.HexIndex = QDAPI.CommonFunctions.EnsureNotNullString(dbReader.GetString(dbReader.GetOrdinal("BOQHexIndex")))
                tskInfo.Guid = QDAPI.CommonFunctions.EnsureNotNullString(dbReader.GetString(dbReader.GetOrdinal("BOQGuid")))
                result.Add(tskInfo.HexIndex, tskInfo)
            End While
        Finally
            If dbReader IsNot Nothing AndAlso Not dbReader.IsClosed Then dbReader.Close()
        End Try

        Return result
    End Function

    Friend Function GetDataForBranch(ByVal IndexOfTheTask As String, ByVal ColumnMapping As IColumnMapping(), ByRef ErrorMessage As String) As Dictionary(Of String, DataTable)
        ErrorMessage = ""

        Dim neededFields As New List(Of String)
        For i = 0 To ColumnMapping.Length - 1
            If ColumnMapping(i).IncludedForReading = True Then
                neededFields.Add(ColumnMapping(i).Mnemonic)
            End If
        Next

        Dim dictOfDataTable As New Dictionary(Of String, DataTable)

        Dim rowInfo As Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of String, Object)))

        ' ProgressStatement is shared state of the underlying estimate. It is switched to this
        ' version only for the read and restored in Finally, even when the read throws.
        Dim CurrentProgressStatement As Integer = underlyingEstimate.ProgressStatement
        Try
            underlyingEstimate.ProgressStatement = Me.Version.Version
            ' Databases are read task by task through GetRowInfoWithProcessedData. Otherwise the
            ' raw rows come from the underlying estimate in one call.
            If underlyingEstimate.DatabaseOfEstimate Then
                rowInfo = GetRowInfoWithProcessedData(IndexOfTheTask, neededFields)
            Else
                rowInfo = underlyingEstimate.GetRowInfoWithRawData(IndexOfTheTask, neededFields, False, QDAPI.Estimate.KindAndNames.Values)
            End If
        Finally
            underlyingEstimate.ProgressStatement = CurrentProgressStatement
        End Try


        If IsNothing(rowInfo) Then
            Return Nothing
        End If

        ' One DataTable per key. Keys with no rows are skipped, so a missing key means no rows.
        For Each kvp As KeyValuePair(Of String, Dictionary(Of Integer, Dictionary(Of String, Object))) In rowInfo
            If IsNothing(kvp.Value) Then Continue For
            If kvp.Value.Count = 0 Then Continue For
            Dim CurrDataTbl As New DataTable

            For i = 0 To ColumnMapping.Length - 1
                If ColumnMapping(i).IncludedForReading = True Then
                    Dim ColDt As DataColumn = Nothing
                    ColDt = New DataColumn(ColumnMapping(i).Mnemonic)
                    ColDt.Caption = ColumnMapping(i).DisplayName
                    If ColumnMapping(i).FieldType = TypeOfField.TypeNumber Then
                        ColDt.DataType = Type.GetType("System.Double")
                    ElseIf (ColumnMapping(i).FieldType = TypeOfField.TypeString) Then
                        ColDt.DataType = Type.GetType("System.String")
                    Else
                        ColDt.DataType = Type.GetType("System.DateTime")
                    End If
                    CurrDataTbl.Columns.Add(ColDt)
                End If
            Next i

            For index = 0 To kvp.Value.Count - 1
                Dim RowDt As DataRow = CurrDataTbl.Rows.Add()
                For MapCount = 0 To ColumnMapping.Length - 1
                    If ColumnMapping(MapCount).IncludedForReading = True Then
                        Try
                            If ColumnMapping(MapCount).FieldType = TypeOfField.TypeNumber Then
                                ' Rows are looked up by key index + 1, so each inner dictionary
                                ' must hold line numbers 1 to Count with no gaps.
                                RowDt.Item(ColumnMapping(MapCount).Mnemonic) = CDbl(kvp.Value(index + 1).Item(ColumnMapping(MapCount).Mnemonic))
                            ElseIf (ColumnMapping(MapCount).FieldType = TypeOfField.TypeString) Then
                                RowDt.Item(ColumnMapping(MapCount).Mnemonic) = CStr(kvp.Value(index + 1).Item(ColumnMapping(MapCount).Mnemonic))
                            Else
                                RowDt.Item(ColumnMapping(MapCount).Mnemonic) = CDate(kvp.Value(index + 1).Item(ColumnMapping(MapCount).Mnemonic))
                            End If
                        Catch ex As Exception
                            ' A failed conversion shows a message box, leaves that cell DBNull and
                            ' carries on with the next field.
                            QDAPI.Common.MsgBox(ex.Message & vbCrLf & ColumnMapping(MapCount).Mnemonic, MsgBoxStyle.Exclamation)
                        End Try
                    End If
                Next MapCount
            Next index

            dictOfDataTable.Add(kvp.Key, CurrDataTbl)
        Next

        Return dictOfDataTable
    End Function

    Private Function GetRowInfoWithProcessedData(ByVal taskIndex As String,
                                                 ByVal fields As List(Of String)) As Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of String, Object)))
        Dim tskData As New Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of String, Object)))

        Dim rowId As New Dictionary(Of String, Dictionary(Of Integer, Object))
        For i = 0 To fields.Count - 1
            rowId.Add(fields(i), Nothing)
        Next

        Dim HexIDList = GetHexIDForScope(taskIndex, True)

        For Each CurTask As String In HexIDList
            ' Each task gets a new dictionary built from the prototype, so values read for one
            ' task do not carry over to the next.
            Dim tmpRowId = New Dictionary(Of String, Dictionary(Of Integer, Object))(rowId)

            Dim RowNumb As Integer = 0
            If CurTask <> "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                RowNumb = underlyingEstimate.GetRowInfo(CurTask, , , tmpRowId)
            Else
                RowNumb = underlyingEstimate.GetRowInfo(CurTask, , , tmpRowId, , True)
            End If

            If RowNumb <= 0 Then
                Continue For
            End If

            For i = 0 To RowNumb - 1
                ' "LineNumber" must be among the requested fields, or this lookup throws.
                Dim currLine As Integer = CInt(tmpRowId("LineNumber").Item(i))

                If currLine <= 0 Then Continue For      ' no total for that row possible; totals can be at lines > 0
                If currLine = 100000 Then Continue For  ' test line

                If Not tskData.ContainsKey(CurTask) Then
                    tskData.Add(CurTask, New Dictionary(Of Integer, Dictionary(Of String, Object)))
                End If

                Dim TotalDetails As Dictionary(Of Integer, Dictionary(Of String, Object)) = tskData(CurTask)

                If Not TotalDetails.ContainsKey(currLine) Then
                    TotalDetails.Add(currLine, New Dictionary(Of String, Object))
                End If

                Dim currTotalRow As Dictionary(Of String, Object) = TotalDetails(currLine)

                For Each field As String In rowId.Keys
                    Dim currentValue As Object = tmpRowId(field).Item(i)
                    ' Add throws if one task reports the same line number twice.
                    currTotalRow.Add(field, currentValue)
                Next
            Next
        Next

        Return tskData
    End Function

    ''' <summary>
    ''' In this sub the values for the row passed as parameters are written in the DataTable.
    ''' This sub does not use the huge Get.RowInfo: it goes to read the total for the row taking it directly from the Sheets of the Wbook 
    ''' </summary>
    ''' <param name="StackForTotals">Handled only in case of TotalLineInsideTheDatatable=True, is a integer array with the last ESTIMATED row where a chapter WAS STARTED 
    ''' (not necessary was terminated). the index is the LEVEL found. It contains the line number where the total for that chapter should be found</param>
    ''' <param name="taskHexID">the Hex Index of the task to read</param>
    ''' <param name="totalsLocation">There are 3 ways to add totals: totals can be added in a row inside the datatable, after a start line for chapters, or after and end of the chapter</param>
    ''' <param name="fieldsToGet">is a Dictionary. The key of the dictionary is the name of the field that should be READ from DB and PRINTED in the VSTO grid. the bool value determines if the field should really be read or just used to identify the position of the datatable</param>
    ''' <param name="rowInCondensed">is the row read on the condensed sheet needed to read values about the level, if it is task or chapter and so on</param>
    ''' <param name="CondensedValues">the worksheet to be read (in condensed mode) splittered, so the thread sewriting to the datable does not need to lock anything: it has its own copy</param>
    ''' <param name="ExpandedValues">the worksheet to be read (in expanded mode) splittered, so the thread sewriting to the datatable does not need to lock anything: it has its own copy</param>
    ''' <param name="dataTable">the datatable to fill as results. it is constructed by the calling routine and not by this routine to minimize locking collisions</param>
    ''' <param name="LineForTotals">in case of total not inside the typical wbs database row where it has been written (TotalLineInsideTheDatatable=True), 
    ''' this gives where the total has to be picked up, because it comes from the row stack. 
    ''' If the value is out of bound no total is read and printed</param>
    ''' <param name="PositionOrdinal">Is a counter. It contains the position of the row in the final result. It is incremented at any call</param>
    ''' <remarks></remarks>
    Private Sub AddRowToWBSDataTable(ByRef StackForTotals() As Integer, _
                               ByVal taskHexID As String, _
                               ByVal totalsLocation As LocationOfTotals, _
                               ByVal fieldsToGet As IList(Of IColumnMapping), _
                               ByVal rowInCondensed As Integer, _
                               ByVal CondensedValues As SpreadsheetGear.Advanced.Cells.IValues, _
                               ByVal ExpandedValues As SpreadsheetGear.Advanced.Cells.IValues, _
                               ByVal additionalFieldsFromDB As IDictionary(Of String, QDAPI.Estimate.TaskInfo), _
                               ByVal dataTable As DataTable, _
                               ByVal LineForTotals As Integer, _
                               ByRef PositionOrdinal As Integer)

        ' Every call adds exactly one row and increments PositionOrdinal once. Ordinals therefore
        ' run 1, 2, 3 in table order, total rows included.
        dataTable.Rows.Add()
        Dim r As DataRow = dataTable.Rows(dataTable.Rows.Count - 1)

        'LOOP and reads
        Dim At As Integer = 0
        Dim IsRowAtmp As Integer = 0
        Dim CurrentIsTask As Integer = 0
        ' LineForTotals = -1 means a real task or chapter row. Any other value makes a synthetic
        ' total row. A total row never gets WBS_HexIndex, so column 0 stays DBNull, and that is
        ' how GetHexIDForScope leaves total rows out.
        If LineForTotals = -1 Then
            ' From here to the WBS_RowWithTotal block the mappings are addressed by index, so
            ' fieldsToGet(0) to fieldsToGet(7) must be the eight built-ins in the order they get
            ' in GetMappingForWBS.
            If fieldsToGet(0).IncludedForReading Then r.Item("WBS_HexIndex") = taskHexID

            CurrentIsTask = 0
            If Not IsNothing(CondensedValues(rowInCondensed, 221)) Then
                ' A missing IsATask cell counts as a chapter (0).
                CurrentIsTask = CInt(CondensedValues(rowInCondensed, 221).Number)
            End If

            If fieldsToGet(1).IncludedForReading Then r.Item("WBS_IsATask") = CurrentIsTask

            If fieldsToGet(2).IncludedForReading Then ' *** "WBS_Level" ***
                If (Not IsNothing(CondensedValues(rowInCondensed, 222))) Then
                    r.Item("WBS_Level") = CondensedValues(rowInCondensed, 222).Number
                Else
                    r.Item("WBS_Level") = 0
                End If
            End If

            If fieldsToGet(3).IncludedForReading Then ' *** "WBS_ByTotal" ***
                If (Not IsNothing(CondensedValues(rowInCondensed, 223))) Then
                    r.Item("WBS_ByTotal") = CondensedValues(rowInCondensed, 223).Number
                Else
                    r.Item("WBS_ByTotal") = 0
                End If
            End If

            If fieldsToGet(4).IncludedForReading Then ' *** "WBS_IsOptional" ***
                If (Not IsNothing(CondensedValues(rowInCondensed, 224))) Then
                    r.Item("WBS_IsOptional") = CondensedValues(rowInCondensed, 224).Number
                Else
                    r.Item("WBS_IsOptional") = 0
                End If
            End If

            If fieldsToGet(5).IncludedForReading Then ' *** "WBS_IsForced" ***
                If (Not IsNothing(CondensedValues(rowInCondensed, 229))) Then
                    r.Item("WBS_IsForced") = CondensedValues(rowInCondensed, 229).Number
                Else
                    r.Item("WBS_IsForced") = 0
                End If
            End If

            ' When Collapsed, the chapter row itself carries the total and tasks do not. In the
            ' other layouts the separate total rows carry it (see the Else branch).
            If fieldsToGet(7).IncludedForReading Then ' *** "WBS_RowWithTotal" ***
                If totalsLocation = LocationOfTotals.Collapsed Then
                    If CurrentIsTask = 0 Then
                        r.Item("WBS_RowWithTotal") = 1
                    Else
                        r.Item("WBS_RowWithTotal") = 0
                    End If
                Else
                    r.Item("WBS_RowWithTotal") = 0
                End If
            End If

            'discover from what row you must pick up the modifiable fields
            At = 0
            If Not IsNothing(CondensedValues(rowInCondensed, 226)) Then
                If Not Double.IsNaN(CondensedValues(rowInCondensed, 226).Number) Then
                    At = CInt(CondensedValues(rowInCondensed, 226).Number) - 1
                End If
            End If
            IsRowAtmp = 0
            If Not IsNothing(CondensedValues(rowInCondensed, 228)) Then
                IsRowAtmp = CInt(CondensedValues(rowInCondensed, 228).Number) - 1
            End If


            Dim tmpTaskInfo As QDAPI.Estimate.TaskInfo = Nothing
            If additionalFieldsFromDB.TryGetValue(taskHexID, tmpTaskInfo) Then
                Dim mapping = fieldsToGet.FirstOrDefault(Function(f) f.Mnemonic.Equals("WBS_Guid", StringComparison.InvariantCultureIgnoreCase))
                If mapping IsNot Nothing AndAlso mapping.IncludedForReading = True Then
                    ' Guid is written only when the task mask marks it. GetAdditionalWbsDataFromDb
                    ' sets that for every entry.
                    If tmpTaskInfo.UseTaskMask AndAlso tmpTaskInfo.TaskMaskObject.Guid Then r.Item("WBS_Guid") = tmpTaskInfo.Guid
                End If
            End If


        Else
            If fieldsToGet(7).IncludedForReading Then ' *** "WBS_RowWithTotal" ***
                r.Item("WBS_RowWithTotal") = 1
            End If
            At = LineForTotals
            IsRowAtmp = LineForTotals
            CurrentIsTask = 0
        End If

        If fieldsToGet(6).IncludedForReading Then ' *** "WBS_OrdinalPosition" ***
            r.Item("WBS_OrdinalPosition") = PositionOrdinal
        End If

        ' Starts at 6 so OrdinalPosition, RowWithTotal and all later fields are visited. Those two
        ' built-ins have no expanded column (-1), so no cell read overwrites the values set above.
        For i = 6 To fieldsToGet.Count - 1
            'with the exception of WBS_RowWithTotal. Level is read inside the code and printed too
            If fieldsToGet(i).IncludedForReading Then

                Dim key As String = fieldsToGet(i).Mnemonic
                Dim RowToSearchInfo As Integer = At

                If LineForTotals = -1 Then
                    ' For a chapter with its own total row: when Collapsed, all fields except the
                    ' WBS_Item, WBS_Description and WBS_Unit columns and the DESCRIPTION_ and
                    ' UNIT_ columns come from the total row. Otherwise the total row is stored in
                    ' the stack, and GetDataForWBS emits it as a separate row later.
                    If (IsRowAtmp > 0) And (CurrentIsTask = 0) Then
                        If totalsLocation = LocationOfTotals.Collapsed Then
                            Select Case UCase(key)
                                Case "WBS_ITEM", "WBS_DESCRIPTION", "WBS_UNIT"
                                    'no change
                                Case Else
                                    If Not (Left(key & Space(20), Len("DESCRIPTION_")) = "DESCRIPTION_" Or _
                                           Left(key & Space(20), Len("UNIT_")) = "UNIT_") Then
                                        RowToSearchInfo = IsRowAtmp
                                    End If
                            End Select

                        Else
                            Dim HexIDLenght As Integer = QDAPI.CommonFunctions.GetLevel(Trim(taskHexID))
                            StackForTotals(HexIDLenght - 1) = IsRowAtmp
                        End If
                    End If
                Else
                    RowToSearchInfo = LineForTotals
                End If

                Dim ColPos As Integer = fieldsToGet(i).PositionInExpanded
                ' A field with no column (-1), a negative row or an empty cell leaves the
                ' DataTable cell DBNull.
                If ColPos > -1 AndAlso RowToSearchInfo > -1 AndAlso Not IsNothing(ExpandedValues(RowToSearchInfo, ColPos)) Then
                    If fieldsToGet(i).FieldType = TypeOfField.TypeString Then
                        r.Item(key) = ExpandedValues(RowToSearchInfo, ColPos).Text
                        If r.Item(key).ToString = "NaN" Then
                            r.Item(key) = ""
                        End If

                    ElseIf fieldsToGet(i).FieldType = TypeOfField.TypeNumber Then
                        ' Values that are not valid numbers, such as errors or NaN, are stored as
                        ' 0.
                        If ExpandedValues.IsValidNumber(ExpandedValues(RowToSearchInfo, ColPos).Number) Then
                            r.Item(key) = ExpandedValues(RowToSearchInfo, ColPos).Number
                        Else
                            r.Item(key) = 0
                        End If
                    Else
                        ' 1900-01-01 is the fallback when the cell number cannot be converted to a
                        ' date.
                        Dim MyDate As Date = New Date(1900, 1, 1)
                        Try
                            MyDate = Date.FromOADate(ExpandedValues(RowToSearchInfo, ColPos).Number)
                        Catch ex As Exception
                        End Try
                        r.Item(key) = MyDate

                        If r.Item(key).ToString = "NaN" Then
                            r.Item(key) = New Date(1900, 1, 1)
                        End If

                    End If
                End If
            End If
        Next

        PositionOrdinal += 1
    End Sub

    ''' <summary>
    ''' Gets a copy of the workbook in the condensed and/or expanded worksheet.
    ''' </summary>
    ''' <param name="wbParameters">the parameters to be used to get copy of the WBS</param>
    ''' <param name="sheetsToInclude">whether the returned Wbs is in the condensed and/or expanded worksheet</param>
    ''' <param name="keepHiddenInfo">determines if there are columns/rows hidden in the WBS: for instance columns with price of products, column with formulas, or rows containig formulas, and formulas in the columns are removed from the row of the formulas</param>
    ''' <returns>a workbook in which is reproduced a sub part of the current workbook showing the WBS, 
    ''' it shows values (i.e. no formulas), shows what the user sees on the screen (i.e. all data row/columns that are supposed to be hidden aren't returned in the copy
    ''' Returns Nothing in case of errors.</returns>
    ''' <remarks></remarks>
    Public Function GetReadOnlyCopyOfWorkbook(ByVal wbParameters As WorkbookParameters, ByVal sheetsToInclude As Ixdaza.UserApi.WbsSheets, ByVal keepHiddenInfo As Boolean) As IWorkbook Implements IWbs.GetReadOnlyCopyOfWorkbook
        LicenseManager.CheckLicense()

        Dim WbsClone As IWorkbook = Nothing
        Try
            ' Every change below is made on the copy. The estimate's own workbook is not modified.
            WbsClone = WorksheetManager.CopyWorkbook(underlyingEstimate.GetWBSWorkbook(Version.Version), wbParameters.FileFormat)
        Catch ex As Exception
            Throw New QdvApiException(ex.Message, ErrorIDs.CannotGetReadOnlyCopyOfWorkbook, ex)
        End Try

        If Not IsNothing(WbsClone) Then

            If Not wbParameters.KeepProtected Then
                WorksheetManager.UnprotectWorkbook(WbsClone)
            End If

            If Not wbParameters.KeepFormulas Then
                For Each ws As IWorksheet In WbsClone.Worksheets
                    ' Copying the cells onto themselves as values removes the formulas from the
                    ' copy.
                    ws.Cells.Copy(ws.Cells, PasteType.PasteValues, PasteOperation.PasteNone, False, False)
                Next
            End If

            If wbParameters.ShowHeadingsAndGridlines Then
                Dim wsm As New WorksheetManager
                wsm.ShowHeadingsAndGridlines(WbsClone)
            End If

            If Not keepHiddenInfo Then
                WbsClone.Worksheets(0).Range(0, 28, 0, 16383).EntireColumn.Delete()
                WbsClone.Worksheets(1).Range(0, 0, 9, 0).EntireRow.Delete()
                ' Columns 0 to 25 of the expanded sheet are the ones before the first WBS field,
                ' which sits at position 26.
                WbsClone.Worksheets(1).Range(0, 0, 0, 25).EntireColumn.Delete()
            End If

            If ((sheetsToInclude And Ixdaza.UserApi.WbsSheets.SheetExpanded) = 0) Then
                ' Deleting the expanded sheet first keeps index 0 pointing at the condensed sheet
                ' for the next check.
                WbsClone.Worksheets(1).Delete() 'You have to delete in this order, you cannot delete all the sheets
            End If

            If ((sheetsToInclude And Ixdaza.UserApi.WbsSheets.SheetCondensed) = 0) Then
                WbsClone.Worksheets(0).Delete()
            End If
        Else
            ' A copy that returns Nothing is reported with the same id as a copy that throws.
            Throw New QdvApiException("Cannot get WBS workbook!", ErrorIDs.CannotGetReadOnlyCopyOfWorkbook)
        End If

        Return WbsClone
    End Function

    Public Function GetTasksForScope(Scope As String, Optional GetAlsoChapters As Boolean = False) As List(Of ITask) Implements IWbs.GetTasksForScope
        Dim result As New List(Of ITask)
        ' Ids that have no cached task are skipped.
        For Each hexId In GetHexIDForScope(Scope, GetAlsoChapters)
            Dim foundTask = GetTask(hexId)
            If foundTask IsNot Nothing Then
                result.Add(foundTask)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Scope is a plain prefix of the hex id, and "" matches everything. Scope "001002" matches
    ''' "001002000000000000000000" itself and all its descendants. A prefix that is not whole
    ''' 3-character groups, such as "00100", also matches siblings like "001003...". The ids come
    ''' from the cached WbsTbl, in table order. On failure Nothing is returned and a global message
    ''' is set.
    ''' </summary>
    Friend Function GetHexIDForScope(ByVal Scope As String, Optional ByVal GetAlsoChapters As Boolean = False) As List(Of String)
        Try
            GetFullData(False)

            Dim myHexList As New List(Of String)
            Dim ColPos As Integer = WbsTbl.Columns.IndexOf("WBS_IsATask")

            Dim RowArr As IEnumerable(Of TmpTask)

            If GetAlsoChapters = False Then
                ' The hex id is always read from column 0, which relies on WBS_HexIndex being the
                ' first column of WbsTbl. Total rows have DBNull there and are excluded.
                RowArr = (From row In WbsTbl.AsEnumerable
                          Where Not row.IsNull(0) AndAlso
                                row.Field(Of Double)(ColPos) = 1 AndAlso
                                row.Field(Of String)(0).StartsWith(Scope)
                         Select New TmpTask() With {.HexID = row.Item(0)}).ToList
            Else
                RowArr = (From row In WbsTbl.AsEnumerable
                          Where Not row.IsNull(0) AndAlso
                                row.Field(Of String)(0).StartsWith(Scope)
                         Select New TmpTask() With {.HexID = row.Item(0)}).ToList
            End If

            For i = 0 To RowArr.Count - 1
                myHexList.Add(RowArr(i).HexID)
            Next

            Return myHexList

        Catch ex As Exception
            SetGlobalErrorMessageIfEmpty("GetHexIDForScope", My.Resources.CannotGetIDsForScope & vbCrLf & vbCrLf & ex.Message)
            Return Nothing
        End Try

    End Function

    Private Function GetHexIDForScopeForMicroLang(ByVal Scope As String, Optional ByVal GetAlsoChapters As Boolean = False) As List(Of String) Implements MicroLanguageApi.IWbsForMicroLang.GetHexIDForScope
        Return GetHexIDForScope(Scope, GetAlsoChapters)
    End Function

    ''' <summary>
    ''' Returns the IDs of all the tasks in the WBS that ARE CHAPTERS and begin with a given word.
    ''' </summary>
    ''' <param name="Chapters">a list of words</param>
    ''' <param name="WhereType">Determines if the chapters have to EXACTLY match the word, or they just have to CONTAIN the word, or they just have to STARTS_ WITH the word</param>
    ''' <returns>a list of Hex ID of the chapters that meet the forementioned conditions</returns>
    ''' <remarks></remarks>
    Friend Function GetHexIdForChapters(ByVal Chapters As String(), ByVal WhereType As WhereConditionType) As List(Of String)
        Dim myHexIDList As New List(Of String)
        GetFullData(False)      ' I need information about names and levels

        Dim itemColumnPos As Integer = WbsTbl.Columns.IndexOf("WBS_Item")
        Dim isATaskPos As Integer = WbsTbl.Columns.IndexOf("WBS_IsATask")

        Dim CurrentChapterName As String = ""
        ' Matching is case-insensitive on WBS_Item, so that column must be in WbsTbl. An id
        ' matched by several words is listed once per word.
        For Each CurrentChapterName In Chapters
            Dim RowArr As IEnumerable(Of TmpTask) = Nothing
            Select Case WhereType
                Case WhereConditionType.exactMatch
                    RowArr = (From row In WbsTbl.AsEnumerable
                             Where Not row.IsNull(0) AndAlso
                                   row.Field(Of Double)(isATaskPos) = 1 AndAlso
                                   row.Field(Of String)(itemColumnPos).ToLower.Equals(CurrentChapterName.ToLower)
                             Select New TmpTask() With {.HexID = row.Item(0)}).ToList
                Case WhereConditionType.containsMatch
                    RowArr = (From row In WbsTbl.AsEnumerable
                             Where Not row.IsNull(0) AndAlso
                                   row.Field(Of Double)(isATaskPos) = 1 AndAlso
                                   row.Field(Of String)(itemColumnPos).ToLower.Contains(CurrentChapterName.ToLower)
                             Select New TmpTask() With {.HexID = row.Item(0)}).ToList
                Case WhereConditionType.startsWith
                    RowArr = (From row In WbsTbl.AsEnumerable
                          Where Not row.IsNull(0) AndAlso
                                row.Field(Of Double)(isATaskPos) = 1 AndAlso
                                row.Field(Of String)(itemColumnPos).ToLower.StartsWith(CurrentChapterName.ToLower)
                          Select New TmpTask() With {.HexID = row.Item(0)}).ToList
            End Select

            For i = 0 To RowArr.Count - 1
                myHexIDList.Add(RowArr(i).HexID)
            Next
        Next

        Return myHexIDList
    End Function

    ''' <summary>
    ''' Returns the IDs of all the TASKS in the WBS that HAS MINUTES
    ''' </summary>
    ''' <returns>a list of Hex ID of the chapters that meet the forementioned conditions</returns>
    ''' <remarks></remarks>
    Friend Function GetHexIdForAllMinutes() As List(Of String)
        Dim myHexIDList As New List(Of String)
        GetFullData(False)      ' I need information about names and levels

        Dim itemColumnPos As Integer = WbsTbl.Columns.IndexOf("WBS_Item")
        Dim isATaskPos As Integer = WbsTbl.Columns.IndexOf("WBS_IsATask")

        ' Every row with WBS_IsATask = 1 is returned, in table order.
        Dim RowArr = (From row In WbsTbl.AsEnumerable
                      Where Not row.IsNull(0) AndAlso
                            row.Field(Of Double)(isATaskPos) = 1
                      Select New TmpTask() With {.HexID = row.Item(0)}).ToList

        For i = 0 To RowArr.Count - 1
            myHexIDList.Add(RowArr(i).HexID)
        Next

        Return myHexIDList
    End Function

    Friend Shared Sub EnsureEstimateVersionIsEditable(ByVal version As IEstimateVersion)
        If version Is Nothing Then Throw New ArgumentNullException("version")
        ' Only version 0, the current one, is editable, and only while it is not frozen.
        If (version.Version <> 0 OrElse version.Estimate.IsCurrentVersionFrozen) Then
            Throw New QdvApiException("The estimate version is not editable. Editable version must be the current (active) one and not frozen.", ErrorIDs.EstimateVersionIsNotEditable)
        End If
    End Sub

    Friend Shared Sub EnsureEstimateVersionIsEditableAllowFrozen(ByVal version As IEstimateVersion)
        If version Is Nothing Then Throw New ArgumentNullException("version")

        ' Like EnsureEstimateVersionIsEditable but frozen is accepted. Only version 0 passes.
        If version.Version <> 0 Then
            Throw New QdvApiException("The estimate version is not editable. Editable version must be the current (active).", ErrorIDs.EstimateVersionIsNotEditable)
        End If
    End Sub

    Friend Shared Function EnsureEstimateVersionIsEditableNoException(ByVal version As IEstimateVersion) As Boolean
        ' Gives the same verdict as EnsureEstimateVersionIsEditable, but as a return value.
        ' Nothing gives False.
        If version Is Nothing Then Return False
        If version.Version <> 0 OrElse version.Estimate.IsCurrentVersionFrozen Then Return False

        Return True
    End Function

    Public Sub RefreshValidationLists() Implements IWbs.RefreshValidationLists
        ' Repainting DVs works good when setup user form is in small mode, but not when in full size mode
        ' However, in small mode, when users clicks the "more" command bar button, it crashes
        ' The only solution is adding checkings every time users clicks a row in the WBS (calling estimate.OnClick VBA code)
        ' This solution does not work since every click costs a lot of execution time
        ' So, since there is no possibility of fixing the small mode problems, this method calls a method that disables repainting in small mode. 

        If IsNothing(underlyingEstimate._InterfaceFrmEstimate) Then
            Throw New QdvApiException("Must be called from macros or requests!", ErrorIDs.RefreshWbsValidationListsMustBeCalledFromMacros)
        End If
        Try
            underlyingEstimate._InterfaceFrmEstimate.RefreshValidationListsInWBS()
        Catch ex As Exception
            Throw New QdvApiException(ex.Message, ErrorIDs.CannotRefreshWbsValidationLists, ex)
        End Try
    End Sub

    Private Sub ClearRowValues(ByVal HexIndex As String, ByVal LineNumber As Integer) Implements MicroLanguageApi.IWbsForMicroLang.ClearRowValues
        ' The hex id must be 24 characters and the line between 1 and 9999. Otherwise only a
        ' message is set. The id must also belong to a cached task.
        If Len(HexIndex) <> 24 OrElse LineNumber < 1 OrElse LineNumber > 9999 Then
            SetGlobalErrorMessageIfEmpty("ClearRowValues", My.Resources.CannotClearRowValues)
            Exit Sub
        End If


        GetTask(HexIndex).Minute.ClearRowValues(LineNumber)
    End Sub
End Class
