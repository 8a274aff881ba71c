' Exposes field and set-of-fields administration for one estimate through IMinutesFieldManager by
' delegating to a frmFieldManager built and loaded in the constructor. Each call checks its
' arguments and uppercases mnemonics before delegating. Fields are cached in a dictionary taken
' from the form at construction and refreshed only when ApplyChanges succeeds. ApplyChanges runs
' the form's apply handler and turns its error state into FieldUpdateFailedException.
' Set-of-fields information is rebuilt from the estimate's column definitions on every query, and
' time-frame updates are normalised and written to the estimate before the form sees them.
' Visibility calls go straight to the estimate and wrap any failure.
Imports Ixdaza.UserApi
Imports System.Windows.Forms
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi.Fields

Public Class MinutesFieldAdmin : Implements IDisposable : Implements IMinutesFieldManager


    ''' <summary>
    ''' Form object that carries out every field and set-of-fields change for this instance; it is
    ''' owned here and disposed by Dispose.
    ''' </summary>
    Private FieldManager As frmFieldManager

    ''' <summary>
    ''' Read for set-of-fields info, curves and the planner; written directly by time-frame updates
    ''' and visibility changes.
    ''' </summary>
    Private estimate As QDAPI.Estimate

    Private disposedValue As Boolean
    ''' <summary>
    ''' Keyed by mnemonic and replaced wholesale by FieldManager.GetFields() in the constructor and
    ''' after a successful ApplyChanges, so fields added or deleted through the form do not appear
    ''' here until then. Lookups use whatever comparer the returned dictionary carries.
    ''' </summary>
    Private fieldsDictionaryCaseInsensitive As Dictionary(Of String, MinutesFieldProperties) = New Dictionary(Of String, MinutesFieldProperties)
    ''' <summary>
    ''' Empty means the instance manages the estimate's own fields; any other value binds it to one
    ''' set of fields and makes every add, delete and update method throw InvalidOperationException.
    ''' </summary>
    Private SetofFields As String = ""

    ''' <summary>
    ''' LoadFields is called before GetFields so that the cached dictionary is taken after the form
    ''' has loaded its fields.
    ''' </summary>
    Public Sub New(estimate As QDAPI.Estimate, setOfFields As String)
        SetofFields = setOfFields
        Me.estimate = estimate
        FieldManager = New frmFieldManager(estimate.MyAPI, estimate, setOfFields, False, True)
        FieldManager.LoadFields()
        fieldsDictionaryCaseInsensitive = FieldManager.GetFields()
    End Sub

    Public ReadOnly Property Fields As System.Collections.Generic.IEnumerable(Of Fields.IMinutesField) Implements Fields.IMinutesFieldManager.Fields
        Get
            ' Values is a view of the current dictionary; once ApplyChanges swaps in a new
            ' dictionary, an enumeration obtained earlier still reads the old one.
            Return fieldsDictionaryCaseInsensitive.Values
        End Get
    End Property

    Public ReadOnly Property SetsOfFields As System.Collections.Generic.IEnumerable(Of SetOfFieldsInformation) Implements Fields.IMinutesFieldManager.SetsOfFields
        Get
            ' Rebuilt from the estimate's column definitions on every read; nothing is cached.
            Return GetSetsOfFields(estimate).Values
        End Get
    End Property

    ''' <summary>
    ''' Checks run in order: bound set, null mnemonic, null name, duplicate. The mnemonic is
    ''' uppercased before the duplicate check and before reaching the form, so "abc" is added as
    ''' "ABC". The new field is not put into the local dictionary, so GetField and this duplicate
    ''' check see it only after ApplyChanges.
    ''' </summary>
    Public Function AddField(mnemonic As String, name As String) As Fields.IMinutesField Implements Fields.IMinutesFieldManager.AddField

        If SetofFields <> "" Then
            Throw New InvalidOperationException("Fields cannot be added to a set of fields.")
        End If

        If mnemonic Is Nothing Then
            Throw New ArgumentNullException("mnemonic")
        End If

        If name Is Nothing Then
            Throw New ArgumentNullException("name")
        End If

        mnemonic = mnemonic.ToUpper()
        If fieldsDictionaryCaseInsensitive.ContainsKey(mnemonic) Then
            Throw New ArgumentException($"A field with the same mnemonic already exists: {mnemonic}")
        End If

        Dim field As MinutesFieldProperties

        field = FieldManager.AddField(mnemonic, name)

        ' A Nothing result from the form becomes an exception, so callers never receive Nothing.
        If field Is Nothing Then
            Throw New InvalidOperationException("Couldn't add the new field.")
        End If

        Return field
    End Function

    ''' <summary>
    ''' Unlike AddField, the mnemonic is not uppercased, and an unknown mnemonic is ignored without
    ''' error; the removal reaches the local dictionary only after ApplyChanges.
    ''' </summary>
    Public Sub DeleteField(mnemonic As String) Implements Fields.IMinutesFieldManager.DeleteField

        If SetofFields <> "" Then
            Throw New InvalidOperationException("Fields cannot be deleted from a set of fields.")
        End If

        If mnemonic Is Nothing Then
            Throw New ArgumentNullException("mnemonic")
        End If

        If fieldsDictionaryCaseInsensitive.ContainsKey(mnemonic) Then
            FieldManager.DeleteField(mnemonic)
        End If

    End Sub

    ''' <summary>
    ''' No duplicate check is made here; the form's Boolean result is returned unchanged.
    ''' </summary>
    Public Function AddSetOfFields(mnemonic As String, name As String, type As SetOfFieldType) As Boolean Implements Fields.IMinutesFieldManager.AddSetOfFields

        If SetofFields <> "" Then
            Throw New InvalidOperationException("Sets of fields cannot be added to a set of fields.")
        End If

        If mnemonic Is Nothing Then
            Throw New ArgumentNullException("mnemonic")
        End If

        If name Is Nothing Then
            Throw New ArgumentNullException("name")
        End If

        mnemonic = mnemonic.ToUpper()
        Return FieldManager.AddSetOfField(mnemonic, name, type)

    End Function

    Public Function UpdateSetOfFields(mnemonic As String, newSetInfo As SetOfFieldsInformation) As Boolean Implements Fields.IMinutesFieldManager.UpdateSetOfFields

        If SetofFields <> "" Then
            Throw New InvalidOperationException("Sets of fields cannot be updated in a set of fields.")
        End If

        If mnemonic Is Nothing Then
            Throw New ArgumentNullException("mnemonic")
        End If

        mnemonic = mnemonic.ToUpper()
        ' GetSetOfFields rebuilds the full map from the estimate; it uppercases again, which
        ' leaves the already uppercased mnemonic as it is.
        Dim oldSetInfo As SetOfFieldsInformation = GetSetOfFields(mnemonic)


        ' Validate the update.
        If oldSetInfo Is Nothing Then
            Throw New ArgumentException($"A set of fields with the mnemonic '{mnemonic}' doesn't exist.", "mnemonic")
        End If

        ' The kind of a set is fixed once created; for example a TimeFrame set cannot be turned
        ' into a Fields set.
        If oldSetInfo.SortOfSetOfField <> newSetInfo.SortOfSetOfField Then
            Throw New InvalidOperationException("You cannot change the SortOfSetOfField property of a set of fields (in newSetInfo parameter).")
        End If

        ' Only time-frame sets are converted and normalised; their corrected settings are written
        ' to the estimate first, then the form receives the caller's unmodified newSetInfo.
        If newSetInfo.SortOfSetOfField = SetOfFieldType.TimeFrame Then
            Dim internalTimeframeSetInfo As QDAPI.Estimate.SetOfFieldInfo = ConvertSetOfFieldsToInternal(newSetInfo)
            internalTimeframeSetInfo = ValidateAndFixTimeframeSetOfFields(internalTimeframeSetInfo)
            estimate.SetSetOfFieldInfo(mnemonic, internalTimeframeSetInfo, True)
        End If

        Return FieldManager.UpdateSetOfField(mnemonic, newSetInfo)

    End Function

    ''' <summary>
    ''' Adjusts an internal time-frame description so its curve, planner, period and start-date
    ''' settings fit the estimate, replacing unsupported values with fallbacks instead of rejecting
    ''' them, except for an unknown main period.
    ''' </summary>
    Private Function ValidateAndFixTimeframeSetOfFields(setInfo As QDAPI.Estimate.SetOfFieldInfo) As QDAPI.Estimate.SetOfFieldInfo

        ' Runs before the curve checks, so a time frame that follows the planner keeps a valid
        ' default curve.
        If setInfo.TimeFrameFollowsPlanner Then
            setInfo.Curves = True
        End If

        ' Example: DefaultCurve "X" missing from the list with "\LINEAR" present becomes
        ' "\LINEAR"; with "\LINEAR" absent it becomes empty. An empty DefaultCurve not in the list
        ' stays empty.
        Dim availableCurvesList As List(Of String) = estimate.EsClReadCurves.GetMnemonicsOfCurves(estimate)
        If Not availableCurvesList.Contains(setInfo.DefaultCurve) Then
            If setInfo.DefaultCurve <> "" AndAlso availableCurvesList.Contains("\LINEAR") Then
                setInfo.DefaultCurve = "\LINEAR"
            Else
                setInfo.DefaultCurve = ""
            End If
        End If

        ' Applied after the substitution, so with curves off the default curve always ends empty.
        If setInfo.Curves = False Then
            setInfo.DefaultCurve = ""
        End If

        ' Without a planner both planner flags are cleared; Curves stays True if it was forced on
        ' above.
        If estimate.GanttFeature = QDAPI.Estimate.EGantt.NotDefined Then
            setInfo.StartDateFollowsPlanner = False
            setInfo.TimeFrameFollowsPlanner = False
        End If

        ' Allowed sub-periods for each main period; EPeriod.no is allowed for every main period
        ' listed.
        Dim sList As New List(Of QDAPI.EPeriod)
        Select Case setInfo.MainPeriod

            Case QDAPI.EPeriod.Day
                sList.Add(QDAPI.EPeriod.Week)
                sList.Add(QDAPI.EPeriod.no)

            Case QDAPI.EPeriod.Week
                sList.Add(QDAPI.EPeriod.Month)
                sList.Add(QDAPI.EPeriod.Quarter)
                sList.Add(QDAPI.EPeriod.no)

            Case QDAPI.EPeriod.Month
                sList.Add(QDAPI.EPeriod.Quarter)
                sList.Add(QDAPI.EPeriod.no)

            Case QDAPI.EPeriod.Quarter
                sList.Add(QDAPI.EPeriod.Year)
                sList.Add(QDAPI.EPeriod.no)

            Case QDAPI.EPeriod.Semester
                sList.Add(QDAPI.EPeriod.Year)
                sList.Add(QDAPI.EPeriod.no)

            Case QDAPI.EPeriod.Year
                sList.Add(QDAPI.EPeriod.no)
        End Select

        ' The first entry of sList is the fallback. For example, MainPeriod Week with
        ' SubPeriod Day becomes Month. If MainPeriod matches no case, sList stays empty and
        ' the time frame is rejected with ArgumentException.
        If sList.Count = 0 Then
            Throw New ArgumentException("The main period of the time frame is not valid.")
        End If
        If Not sList.Contains(setInfo.SubPeriod) Then
            setInfo.SubPeriod = sList(0)
        End If

        ' Example: Periods 0 becomes 2; with a Number data type and SubPeriod no it then becomes
        ' 3, so such a time frame ends with at least 3 periods.
        If setInfo.Periods < 2 Then
            setInfo.Periods = 2
        End If

        If setInfo.Periods = 2 AndAlso setInfo.DataType = QDAPI.Common.EDataType.Number AndAlso setInfo.SubPeriod = QDAPI.EPeriod.no Then
            setInfo.Periods = 3
        End If

        ' GanttFeature is tested again alongside the Gantt1 Nothing check; when all three hold,
        ' the start date is replaced by Gantt1.MinDate.
        If setInfo.StartDateFollowsPlanner AndAlso estimate.GanttFeature <> QDAPI.Estimate.EGantt.NotDefined AndAlso estimate.Gantt1 IsNot Nothing Then
            setInfo.StartDate = estimate.Gantt1.MinDate
        End If

        ' Callers must use the returned value.
        Return setInfo

    End Function

    ''' <summary>
    ''' Copies the public description field by field into the estimate's form; an unmatched
    ''' TypeOfTimeFrame or TimeFrameHeaderFormat leaves DataType or UseWhat at its default.
    ''' </summary>
    Private Function ConvertSetOfFieldsToInternal(setInfo As SetOfFieldsInformation) As QDAPI.Estimate.SetOfFieldInfo
        Dim retInfo As New QDAPI.Estimate.SetOfFieldInfo

        retInfo.Curves = setInfo.UseCurves

        Select Case setInfo.TypeOfTimeFrame
            Case TypeOfTimeFrameField.MoneyTimeFrame
                retInfo.DataType = QDAPI.Common.EDataType.Money
            Case TypeOfTimeFrameField.NumberTimeFrame
                retInfo.DataType = QDAPI.Common.EDataType.Number
            Case TypeOfTimeFrameField.TimeTimeFrame
                retInfo.DataType = QDAPI.Common.EDataType.Time
        End Select

        retInfo.DefaultCurve = setInfo.DefaultCurve
        retInfo.IsPartOfCost = setInfo.IsPartOfCost
        retInfo.MainPeriod = ConvertToInternal(setInfo.MainPeriod)
        retInfo.Periods = setInfo.NumberOfPeriods
        retInfo.StartDate = setInfo.StartingDate
        retInfo.StartDateFollowsPlanner = setInfo.StartDateFollowsPlanner
        retInfo.SubPeriod = ConvertToInternal(setInfo.SubPeriod)
        retInfo.TimeFrameFollowsPlanner = setInfo.TimeFrameFollowsPlanner

        Select Case setInfo.TimeFrameHeaderFormat
            Case TimeFrameHeaderFormat.PerDay
                retInfo.UseWhat = QDAPI.Common.EShowInHeader.Day
            Case TimeFrameHeaderFormat.PerMonth
                retInfo.UseWhat = QDAPI.Common.EShowInHeader.Month
            Case TimeFrameHeaderFormat.PerYear
                retInfo.UseWhat = QDAPI.Common.EShowInHeader.Year
        End Select

        ' Looks up setInfo.Mnemonic, not the uppercased mnemonic passed to UpdateSetOfFields. An
        ' existing set keeps its current name; otherwise DescriptionShort is used, or "New time
        ' frame" when that is empty or Nothing.
        Dim existingSetInfo As QDAPI.Estimate.SetOfFieldInfo = estimate.GetSetOfFieldInfo(setInfo.Mnemonic)
        If existingSetInfo IsNot Nothing Then
            retInfo.NameOfTimeFrameFields = existingSetInfo.NameOfTimeFrameFields
        ElseIf Not String.IsNullOrEmpty(setInfo.DescriptionShort) Then
            retInfo.NameOfTimeFrameFields = setInfo.DescriptionShort
        Else
            retInfo.NameOfTimeFrameFields = "New time frame"
        End If

        Return retInfo

    End Function


    ''' <summary>
    ''' Maps by member name, one case per listed member; any other value returns EPeriod's default
    ''' (zero) value.
    ''' </summary>
    Private Function ConvertToInternal(userAPiFormat As TimeFramePeriodType) As QDAPI.EPeriod
        Select Case userAPiFormat
            Case TimeFramePeriodType.Year
                Return QDAPI.EPeriod.Year
            Case TimeFramePeriodType.Day
                Return QDAPI.EPeriod.Day
            Case TimeFramePeriodType.Quarter
                Return QDAPI.EPeriod.Quarter
            Case TimeFramePeriodType.no
                Return QDAPI.EPeriod.no
            Case TimeFramePeriodType.Month
                Return QDAPI.EPeriod.Month
            Case TimeFramePeriodType.Semester
                Return QDAPI.EPeriod.Semester
            Case TimeFramePeriodType.Week
                Return QDAPI.EPeriod.Week
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' language and progress go to the form unchanged and default to empty strings; no mnemonic is
    ''' involved, so no uppercasing or duplicate check happens.
    ''' </summary>
    Public Function AddSpecialField(fieldKind As SpecialFieldKind, Optional language As String = "", Optional progress As String = "") As Fields.IMinutesField Implements Fields.IMinutesFieldManager.AddSpecialField

        If SetofFields <> "" Then
            Throw New InvalidOperationException("Fields cannot be added to a set of fields.")
        End If
        Dim field = FieldManager.AddSpecialField(fieldKind, language, progress)

        If field Is Nothing Then
            Throw New InvalidOperationException("Couldn't add the new special field.")
        End If
        Return field
    End Function

    ''' <summary>
    ''' No existence check: the uppercased mnemonic and Type go straight to the form, and any result
    ''' is not used.
    ''' </summary>
    Public Sub DeleteSetOfFields(mnemonic As String, Type As SetOfFieldType) Implements Fields.IMinutesFieldManager.DeleteSetOfFields

        If SetofFields <> "" Then
            Throw New InvalidOperationException("Sets of fields cannot be deleted from a set of fields.")
        End If
        If mnemonic Is Nothing Then
            Throw New ArgumentNullException("mnemonic")
        End If


        mnemonic = mnemonic.ToUpper()
        FieldManager.DeleteSetOfField(mnemonic, Type)

    End Sub

    ''' <summary>
    ''' The mnemonic is used as given, not uppercased, so a match depends on the dictionary's
    ''' comparer. A Nothing mnemonic makes ContainsKey throw ArgumentNullException.
    ''' </summary>
    Public Function GetField(mnemonic As String) As Fields.IMinutesField Implements Fields.IMinutesFieldManager.GetField

        If fieldsDictionaryCaseInsensitive.ContainsKey(mnemonic) Then
            Return fieldsDictionaryCaseInsensitive.Item(mnemonic)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Same lookup rules as GetField, reporting only presence.
    ''' </summary>
    Public Function FieldExists(mnemonic As String) As Boolean Implements Fields.IMinutesFieldManager.FieldExists
        Return fieldsDictionaryCaseInsensitive.ContainsKey(mnemonic)
    End Function

    ''' <summary>
    ''' Uppercases only when the instance is not bound to a set of fields; when bound, the mnemonic
    ''' is matched as given. Each call rebuilds the whole map from the estimate.
    ''' </summary>
    Public Function GetSetOfFields(mnemonic As String) As SetOfFieldsInformation Implements Fields.IMinutesFieldManager.GetSetOfFields

        If SetofFields = "" Then
            mnemonic = mnemonic.ToUpper()
        End If

        Dim setsDictionary As Dictionary(Of String, SetOfFieldsInformation) = GetSetsOfFields(estimate)

        If setsDictionary.ContainsKey(mnemonic) Then
            Return setsDictionary(mnemonic)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Always uppercases, unlike GetSetOfFields on a bound instance.
    ''' </summary>
    Public Function SetOfFieldsExists(mnemonic As String) As Boolean Implements Fields.IMinutesFieldManager.SetOfFieldsExists
        mnemonic = mnemonic.ToUpper
        Return GetSetsOfFields(estimate).ContainsKey(mnemonic)
    End Function

    ''' <summary>
    ''' Calls the form's apply handler directly with Nothing sender and arguments, then reads its
    ''' error state: an empty ErrorText means success and the field dictionary is reloaded;
    ''' otherwise nothing is reloaded and an exception is thrown.
    ''' </summary>
    Public Sub ApplyChanges() Implements Fields.IMinutesFieldManager.ApplyChanges

        FieldManager.btnApply_Click(Nothing, Nothing)
        If FieldManager.ErrorText = "" Then
            fieldsDictionaryCaseInsensitive = FieldManager.GetFields()
            Return
        End If

        Dim errorMessage As String = FieldManager.ErrorText
        Dim errorSourcesetOfFields As SetOfFieldType
        ' ErrorSheet 0 or 1 maps to All, 2 to MacroSetOfFields, 3 to Fields, 4 to TimeFrame; any
        ' other number leaves the variable at SetOfFieldType's default value.
        Select Case FieldManager.ErrorSheet
            Case 0, 1
                errorSourcesetOfFields = SetOfFieldType.All
            Case 2
                errorSourcesetOfFields = SetOfFieldType.MacroSetOfFields
            Case 3
                errorSourcesetOfFields = SetOfFieldType.Fields
            Case 4
                errorSourcesetOfFields = SetOfFieldType.TimeFrame
        End Select
        Dim errorFieldOrTimeframeMnemonic As String = FieldManager.ErrorMnemonic
        Dim propertyName As String = Nothing
        ' ErrorColumn is translated to a MinutesFieldProperties property name so the exception
        ' names a property rather than a column index.
        propertyName = MinutesFieldProperties.ColumnIndexToPropertyName(FieldManager.ErrorColumn)
        Throw New FieldUpdateFailedException(errorMessage, errorSourcesetOfFields, errorFieldOrTimeframeMnemonic, propertyName)
    End Sub

    ''' <summary>
    ''' Shared, so it works on any estimate passed in; scans the column definition map and produces
    ''' at most one entry per set, keyed by the column's SetOfFields value.
    ''' </summary>
    Public Shared Function GetSetsOfFields(estimate As QDAPI.Estimate) As Dictionary(Of String, SetOfFieldsInformation)
        Dim columns As Dictionary(Of String, QDAPI.ColumnDefiner) = estimate.GetColumnDefinitionMap()
        Dim retMap As New Dictionary(Of String, SetOfFieldsInformation)

        ' Columns with these four mnemonics are skipped; List.Contains compares exactly, so case
        ' matters.
        Dim rejectedMnemonics As New List(Of String)
        rejectedMnemonics.Add("EmbeddedExcel")
        rejectedMnemonics.Add("EmbeddedWord")
        rejectedMnemonics.Add("QuantityInMinutes")
        rejectedMnemonics.Add("QuantityInOptions")

        For Each columnDef As KeyValuePair(Of String, QDAPI.ColumnDefiner) In columns
            If columnDef.Value.ReservedForSystem Then
                Continue For
            End If
            If rejectedMnemonics.Contains(columnDef.Key) Then
                Continue For
            End If

            ' A column counts only with a non-empty short set name and a set not yet in the map,
            ' so the first qualifying column of each set supplies its descriptions.
            If columnDef.Value.SetOfFieldNameL("") <> "" AndAlso Not retMap.ContainsKey(columnDef.Value.SetOfFields) Then
                Dim setInfo As New SetOfFieldsInformation
                setInfo.Mnemonic = columnDef.Value.SetOfFields
                setInfo.DescriptionShort = columnDef.Value.SetOfFieldNameL("")
                setInfo.DescriptionLong = columnDef.Value.SetOfFieldName

                ' Other table kinds add no entry.
                Select Case columnDef.Value.FromWhichTable

                    ' Macro and Fields entries get identical placeholder values: no main or sub
                    ' period, start 1900-01-01, zero periods, money type, part of cost.
                    Case QDAPI.FromWhichTableEnum.TimeFrameFromOrganizer
                        setInfo.SortOfSetOfField = SetOfFieldType.MacroSetOfFields
                        setInfo.MainPeriod = TimeFramePeriodType.no
                        setInfo.SubPeriod = TimeFramePeriodType.no
                        setInfo.StartingDate = CDate("1900.01.01")
                        setInfo.NumberOfPeriods = 0
                        setInfo.TimeFrameFollowsPlanner = False
                        setInfo.StartDateFollowsPlanner = False
                        setInfo.IsPartOfCost = True
                        setInfo.TypeOfTimeFrame = TypeOfTimeFrameField.MoneyTimeFrame
                        retMap.Add(columnDef.Value.SetOfFields, setInfo)

                    Case QDAPI.FromWhichTableEnum.Fields
                        setInfo.SortOfSetOfField = SetOfFieldType.Fields

                        setInfo.MainPeriod = TimeFramePeriodType.no
                        setInfo.SubPeriod = TimeFramePeriodType.no
                        setInfo.StartingDate = CDate("1900.01.01")
                        setInfo.NumberOfPeriods = 0
                        setInfo.TimeFrameFollowsPlanner = False
                        setInfo.StartDateFollowsPlanner = False
                        setInfo.IsPartOfCost = True
                        setInfo.TypeOfTimeFrame = TypeOfTimeFrameField.MoneyTimeFrame
                        retMap.Add(columnDef.Value.SetOfFields, setInfo)

                    Case QDAPI.FromWhichTableEnum.EstimateLevelUsersDefinedTimeFrame
                        ' A user time-frame column whose set has no estimate info is skipped; a
                        ' later column of the same set repeats the lookup.
                        Dim timeframeSetInfo As QDAPI.Estimate.SetOfFieldInfo = estimate.GetSetOfFieldInfo(columnDef.Value.SetOfFields)
                        If timeframeSetInfo Is Nothing Then
                            Continue For
                        End If

                        setInfo.SortOfSetOfField = SetOfFieldType.TimeFrame
                        ' Periods are copied by numeric value, whereas ConvertToInternal maps the
                        ' other direction by name.
                        setInfo.MainPeriod = ConvertEnumByValue(Of TimeFramePeriodType)(timeframeSetInfo.MainPeriod)
                        setInfo.SubPeriod = ConvertEnumByValue(Of TimeFramePeriodType)(timeframeSetInfo.SubPeriod)
                        setInfo.StartingDate = timeframeSetInfo.StartDate
                        setInfo.NumberOfPeriods = timeframeSetInfo.Periods
                        setInfo.TimeFrameFollowsPlanner = timeframeSetInfo.TimeFrameFollowsPlanner
                        setInfo.StartDateFollowsPlanner = timeframeSetInfo.StartDateFollowsPlanner
                        setInfo.IsPartOfCost = timeframeSetInfo.IsPartOfCost

                        ' Any data type other than Money or Number is reported as TimeTimeFrame.
                        Select Case timeframeSetInfo.DataType
                            Case QDAPI.Common.EDataType.Money
                                setInfo.TypeOfTimeFrame = TypeOfTimeFrameField.MoneyTimeFrame
                            Case QDAPI.Common.EDataType.Number
                                setInfo.TypeOfTimeFrame = TypeOfTimeFrameField.NumberTimeFrame
                            Case Else
                                setInfo.TypeOfTimeFrame = TypeOfTimeFrameField.TimeTimeFrame
                        End Select

                        setInfo.UseCurves = timeframeSetInfo.Curves
                        setInfo.DefaultCurve = timeframeSetInfo.DefaultCurve

                        ' An unmatched UseWhat leaves TimeFrameHeaderFormat at its default.
                        Select Case timeframeSetInfo.UseWhat
                            Case QDAPI.Common.EShowInHeader.Day
                                setInfo.TimeFrameHeaderFormat = TimeFrameHeaderFormat.PerDay
                            Case QDAPI.Common.EShowInHeader.Month
                                setInfo.TimeFrameHeaderFormat = TimeFrameHeaderFormat.PerMonth
                            Case QDAPI.Common.EShowInHeader.Year
                                setInfo.TimeFrameHeaderFormat = TimeFrameHeaderFormat.PerYear
                        End Select

                        retMap.Add(columnDef.Value.SetOfFields, setInfo)

                End Select

            End If
        Next

        Return retMap

    End Function

    ''' <summary>
    ''' Places the fields at the end with no reference field; the view enum is converted by member
    ''' name.
    ''' </summary>
    Public Sub MakeFieldsVisible(fields As IEnumerable(Of String), view As EstimateColumnsView, forUsers As FieldUserScope) Implements Fields.IMinutesFieldManager.MakeFieldsVisible
        Try
            Dim qdvView As QDAPI.Estimate.View = ConvertEnumByName(Of QDAPI.Estimate.View)(view)
            estimate.MakeFieldsVisible(fields, qdvView, forUsers, FieldPlacementPosition.AtTheEnd, "")
        Catch ex As Exception
            ' Every failure, including argument errors, surfaces as IxdazaApiException with code
            ' 500 and keeps the cause as the inner exception.
            Throw New IxdazaApiException($"Couldn't change fields visibility. {ex.Message}", 500, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same conversion and error wrapping as the shorter overload, with the caller's placement and
    ''' reference field.
    ''' </summary>
    Public Sub MakeFieldsVisible(fields As IEnumerable(Of String), view As EstimateColumnsView, forUsers As FieldUserScope, fieldsPlacement As FieldPlacementPosition, referenceField As String) Implements Fields.IMinutesFieldManager.MakeFieldsVisible
        Try
            Dim qdvView As QDAPI.Estimate.View = ConvertEnumByName(Of QDAPI.Estimate.View)(view)
            estimate.MakeFieldsVisible(fields, qdvView, forUsers, fieldsPlacement, referenceField)
        Catch ex As Exception
            Throw New IxdazaApiException($"Couldn't change fields visibility. {ex.Message}", 500, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same conversion and wrapping; no placement applies when hiding.
    ''' </summary>
    Public Sub MakeFieldsInvisible(fields As IEnumerable(Of String), view As EstimateColumnsView, forUsers As FieldUserScope) Implements Fields.IMinutesFieldManager.MakeFieldsInvisible
        Try
            Dim qdvView As QDAPI.Estimate.View = ConvertEnumByName(Of QDAPI.Estimate.View)(view)
            estimate.MakeFieldsInvisible(fields, qdvView, forUsers)
        Catch ex As Exception
            Throw New IxdazaApiException($"Couldn't change fields visibility. {ex.Message}", 500, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Goes through the underlying integral value: a source member with value n becomes the TEnum
    ''' member with value n, whatever their names.
    ''' </summary>
    Private Shared Function ConvertEnumByValue(Of TEnum)(sourceEnum As [Enum]) As TEnum
        Return CType(Convert.ChangeType(sourceEnum, [Enum].GetUnderlyingType(sourceEnum.[GetType]())), TEnum)
    End Function

    ''' <summary>
    ''' Matches by member name, ignoring case; a name absent from TEnum makes Enum.Parse throw
    ''' ArgumentException, which the visibility methods wrap.
    ''' </summary>
    Private Shared Function ConvertEnumByName(Of TEnum)(sourceEnum As [Enum]) As TEnum
        Return DirectCast([Enum].Parse(GetType(TEnum), sourceEnum.ToString(), True), TEnum)
    End Function

    ' Dispose pattern
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The form is disposed at most once and only when disposing is True; disposedValue is set
        ' even when disposing is False.
        If Not Me.disposedValue Then
            If disposing AndAlso Me.FieldManager IsNot Nothing Then
                FieldManager.Dispose()
            End If

        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Always passes True; the class declares no finalizer.
        Dispose(True)
    End Sub

End Class
