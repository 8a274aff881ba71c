Imports QDAPI
Imports Ixdaza.UserApi
Imports SpreadsheetGear
Imports Ixdaza
Imports Ixdaza.CommonApi

''' <summary>
''' Nomenclatures API. It represents the technical aspects of the nomenclatures creation and management.
''' </summary>
''' <remarks>
''' Principles: the definition of the rows in the nomenclatures is seen as a conversion between the block 
''' to the rows displayed in nomenclatures.
''' </remarks>
Friend Class Nomenclatures
    Implements INomenclatures

    Private _OverheadWorkbookIsResquestedForLock As Boolean = False

    Private ReadOnly Property LicenseManager As ILicenseManager
        Get
            ' A missing license manager is replaced on first access, so CheckLicense can
            ' always be called without a null test.
            If (Me._LicenseManager Is Nothing)
                Me._LicenseManager = New NullLicenceManager()
            End If
            Return  Me._LicenseManager 
        End Get
    End Property

    ''' <summary>
    ''' Constructor setting the intenal field for the estimates.
    ''' </summary>
    ''' <param name="estimate">the estimate from SDK related to the current estimate</param>
    ''' <param name="estimateVersion">Version of the estimate to be accessed</param>
    Friend Sub New(ByVal estimate As QDAPI.Estimate, ByVal estimateVersion As IEstimateVersion, licenseMgr As ILicenseManager)
        Me._Estimate = estimate
        Me.Version = estimateVersion
        Me._LicenseManager = licenseMgr
        ' This clears the list set by the field initialiser, so the first read of
        ' ColumnMappings loads the mappings from the estimate.
        Refresh()
    End Sub

    ''' <summary>
    ''' Backing field of the column mappings; Nothing means that they must be read again.
    ''' </summary>
    Private _ColumnMappings As New List(Of IColumnMapping)

    ''' <summary>
    ''' ColumnMappings for nomenclatures.
    ''' </summary>
    ''' <remarks>
    ''' ColumnsMappings is a list of fields exposed as columns to the public. They are read from the GDI
    ''' </remarks>
    Friend Property ColumnMappings As List(Of IColumnMapping) Implements INomenclatures.ColumnMappings
        Get
            ' Nothing means the mappings must be read again. Refresh and the setter can both
            ' force this, and a read failure surfaces here as QdvApiException 10847.
            If _ColumnMappings Is Nothing Then
                _ColumnMappings = GetColumnMappings()
            End If
            Return _ColumnMappings
        End Get
        Set(value As List(Of IColumnMapping))
            _ColumnMappings = value
        End Set
    End Property

    Private _LicenseManager      As ILicenseManager = Nothing

    ''' <summary>
    ''' Estimate containing the nomenclatures.
    ''' </summary>
    Private _Estimate As QDAPI.Estimate

    ''' <summary>
    ''' Version of the estimate to be accessed.
    ''' </summary>
    Private Version As IEstimateVersion

    ''' <summary>
    ''' Get all nomenclature properties : some from QdvSdk cannot be exposed. So custom object.
    ''' </summary>
    ''' <returns>Object with current set of values for nomenclautres</returns>
    Public Function GetProperties() As NomenclaturesProperties Implements INomenclatures.GetProperties
        ' Each option falls back to the default given here when reading it throws. For
        ' example, with no stored group-by the result is "Manufacturer".
        Dim properties As NomenclaturesProperties = new NomenclaturesProperties
        properties.GroupBy = Me.GetGlobalOptionText("NomenclaturesGroupBy", True, "Manufacturer")
        properties.SortBy = Me.GetGlobalOptionText("NomenclaturesSortBy", True,"")
        ' Colour marking is not read from the options; it always starts as None.
        properties.Color = NomenclatureColorMarking.None
        properties.Filter = Me.GetGlobalOptionNumber("NomenclaturesFilter1", True, 3)
        properties.Mode = Me.GetGlobalOptionNumber("NomenclaturesMode", True, 3)
        ' Any nonzero stored value means the overhead minute is included.
        properties.IncludeOverheadMinute = Me.GetGlobalOptionNumber("NomenclaturesIncludeHat", True, 0) <> 0
        ' The mappings are reloaded so IncludedColumns reflects the estimate's current columns
        ' rather than a cached list.
        Me.Refresh()
        properties.IncludedColumns = new List(Of String)
        For Each col As IColumnMapping In me.ColumnMappings
            ' A field with PositionOfField 0 maps to -1 and is left out. Position 1 maps to 0
            ' and is included.
            If col.PositionInExpanded>= 0 then
                properties.IncludedColumns.Add(col.Mnemonic)
            end if
        Next
        Return properties
    End Function

    Private Function GetGlobalOptionText(ByVal varName As String, ByVal useProfile As Boolean, ByVal defaultValue As String) As String
        Try
            ' Option names are upper-cased before lookup, so callers may pass any case.
            Return Me._Estimate.GetInformationText(varName.ToUpper, useProfile)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function
    Private Function GetGlobalOptionNumber(ByVal varName As String, ByVal useProfile As Boolean, ByVal defaultValue As double) As double
        Try
            Return Me._Estimate.GetInformationValue(varName.ToUpper, useProfile)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Get list of fields names for nomenclatures that are available for outputting columns
    ''' in nomenclatures
    ''' </summary>
    ''' <returns>List of field names </returns>
    ''' <remarks>Calls the nomenclautres options to return columns for grouping, but having empty grouping by will result
    ''' into a complete list.</remarks>
    Public Function GetAvailableColumnsForGrouping() As List(Of IColumnMapping) Implements INomenclatures.GetAvailableColumnsForGrouping
        ' The values of the sorted list are looked up as mnemonics. Fields without an exposed
        ' mapping, such as hidden or flag columns, are dropped, and the order follows the
        ' list's keys.
        Dim groups As SortedList(of String, String) = _Estimate.GroupbySortedList
        Dim result = new List(Of IColumnMapping)
        For Each g As KeyValuePair(Of String, String) In groups
            Dim field = g.Value
            Dim col = Me.TryGetColumnMapping(Field)
            If col isNot Nothing
                result.Add(col)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Get list of fields names for nomenclatures that are available for outputting columns
    ''' in sorting of nomenclatures
    ''' </summary>
    ''' <returns>List of sorted column mapping</returns>
    ''' <remarks>Calls the nomenclautres options to return columns for grouping, but having empty sorting by will result.
    ''' into a complete list</remarks>
    Public Function GetAvailableColumnsForSorting() As List(Of IColumnMapping) Implements INomenclatures.GetAvailableColumnsForSorting
        Dim groups As SortedList(of String, String) = _Estimate.SortBySortedList
        Dim result = new List(Of IColumnMapping)
        For Each g As KeyValuePair(Of String, String) In groups
            Dim field = g.Value
            Dim col = Me.TryGetColumnMapping(Field)
            If col isNot Nothing
                result.Add(col)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Try to get a column mapping from the list of ColumnMappings.
    ''' </summary>
    ''' <param name="mnemonic">Searched mnemonic.</param>
    ''' <returns>Found mapping or null.</returns>
    Private Function TryGetColumnMapping (byVal mnemonic As string) As IColumnMapping
        ' The first mapping with a matching mnemonic wins. Nothing is returned when none
        ' matches.
        For Each col As IColumnMapping In me.ColumnMappings
            If col.Mnemonic = mnemonic Then
                Return col
            end if
        Next
        Return Nothing
    end function

    ''' <summary>
    ''' Create nomenclatures from the current estimate.
    ''' </summary>
    ''' <returns>Workbook with the nomenclatures</returns>
    ''' <remarks>Each block of estimate generates a (set of) lines in the nomenclatures 
    ''' (exactly it is the block minutes which are mapped with (a set of) lines.
    ''' Each nomenclatures corresponds to a column in  the estimate, which is called a column mapping. This mapping
    ''' Can then be used to call set value or get values on the intenrall columns of the nomenclautres.
    ''' <para>
    ''' The function accepts some parameters that define how to sort the lines, how to group them...
    ''' It is possible to get the properties of nomenclautres to modify it and then publish them with this function.
    ''' </para>
    ''' <para>
    ''' Example: grouping by ManfuacturerId, the block minutes will be grouped together from a given manufacturer.
    ''' </para>
    ''' </remarks>
    Public Function GetWorkbook(properties As NomenclaturesProperties, Optional ByVal Scope As String = "001000000000000000000000", Optional ByVal WithFormulas As Boolean = False, Optional ByVal FontName As String = "Calibri", Optional ByVal FontSize As Integer = 11, Optional ByVal ShowGridLines As Boolean = True, Optional ByVal HeadColor As Integer = 13619151) As IWorkbook Implements INomenclatures.GetWorkbook

        ' The license is checked before the version, so an unlicensed call fails even for a
        ' valid version.
        LicenseManager.CheckLicense()

        ' This check sits outside the Try, so callers get a NotSupportedException carrying
        ' code 10820 in Data("QdvExceptionID"), not a QdvApiException.
        If (Me.Version.Version <> 0) Then
            Dim reason = "Invalid version index. Only the current version (index=0) is supported."
            Dim errorMessage = My.Resources.CannotCreateNomenclatures & vbCrLf & vbCrLf & reason
            Dim errorCode = 10820
            ' The global error message is only set when none is already recorded.
            ErrorHandling.SetGlobalErrorMessageIfEmpty(NameOf(GetWorkbook), errorMessage, -1)
            Dim notSupportedEx = New NotSupportedException(errorMessage)
            notSupportedEx.Data.Add("QdvExceptionID", errorCode)
            Throw notSupportedEx
        End If

        Dim nomenclaturesApi As clNomenAPI = New clNomenAPI
        Dim settings As clNomenAPI.NomenSettings = New clNomenAPI.NomenSettings()
        Try
            settings.NomenclaturesColor = TranslateEstimateColorToNomenclatureColor(properties.Color)
            ' A Filter or Mode value that cannot be converted is caught below and rethrown as
            ' QdvApiException 10820.
            settings.NomenclaturesFilter1 = Converter.ConvertEnumByName(Of clNomenAPI.Filter1IDs)(properties.Filter)
            settings.NomenclaturesFontName = FontName
            settings.NomenclaturesFontSize = FontSize
            settings.NomenclaturesGridlines = ShowGridLines
            settings.NomenclaturesGroupBy = properties.GroupBy
            settings.NomenclaturesIncludeHat = properties.IncludeOverheadMinute

            settings.NomenclaturesMode = Converter.ConvertEnumByName(Of clNomenAPI.ModeIds)(properties.Mode)
            settings.NomenclaturesSortBy = properties.SortBy
            settings.NomenclaturesTask = Scope
            settings.NomenclaturesTaskColor = HeadColor
            settings.ViewType = QDAPI.Estimate.ViewType.Normal 'initilization for iViewType
            Dim nomenclaturesWbookResult As IWorkbook = Nothing
            Try
                Dim columnsFilteredMnemo As List(Of String) = Nothing
                ' Nothing asks for all computed columns. An empty IncludedColumns list is
                ' passed as an empty list, not as Nothing.
                If Not IsNothing(properties.IncludedColumns) Then
                    ' A new list is built, so the list passed on is not the caller's
                    ' IncludedColumns instance.
                    columnsFilteredMnemo = new List(Of String)
                    For i As Integer = 0 To properties.IncludedColumns.Count - 1
                        columnsFilteredMnemo.Add(properties.IncludedColumns(i))
                    Next
                Else
                    'Nothing => getting all columns computed
                End If
                nomenclaturesWbookResult = nomenclaturesApi.GetNomenclaturesWbook(_Estimate, settings, columnsFilteredMnemo, WithFormulas)
                ' This exception is wrapped by both catch blocks, so the original cause sits
                ' two levels down in InnerException.
                If (IsNothing(nomenclaturesWbookResult))
                    Throw new QdvApiException(My.Resources.CannotCreateNomenclatures, ErrorIDs.CannotCreateNomenclatures)
                End If
                ' Headings and gridlines are only switched on here; when ShowGridLines is
                ' False the workbook is left as built.
                If(ShowGridLines) Then
                    Dim worksheetManager As WorksheetManager = New WorksheetManager()
                    worksheetManager.ShowHeadingsAndGridlines(nomenclaturesWbookResult)
                End If
            Catch ex As Exception
                Throw New QdvApiException (My.Resources.CannotCreateNomenclatures, 10820, ex)
            End Try
            Return nomenclaturesWbookResult
        Catch ex As Exception
            Throw New QdvApiException (My.Resources.CannotCreateNomenclatures, 10820, ex)
        Finally
            settings = Nothing
            nomenclaturesApi = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get a readonly copy of a nomenclautres workbook.
    ''' </summary>
    ''' <param name="wbParameters">Parameters used to get the copy.</param>
    ''' <returns>The workbook containing nomenclatures.</returns>
    ''' <remarks>This function is not the one used to create the nomenclatures, but to get the result of the
    ''' existing nomenclatures : it retumns a copy because returning a read only workbookis not obvious without
    ''' affectation virally the whole application : so returns a copy.
    ''' </remarks>
    Public Function GetReadOnlyCopyOfWorkbook(ByVal wbParameters As WorkbookParameters) As IWorkbook Implements INomenclatures.GetReadOnlyCopyOfWorkbook
        LicenseManager.CheckLicense()

        ' This check is outside the Try, so it is not wrapped in a QdvApiException.
        If (Me.Version.Version <> 0) Then
            Dim reason = "Invalid version index. Only the current version (index=0) is supported."
            Dim errorMessage = My.Resources.CannotCreateNomenclatures & vbCrLf & vbCrLf & reason
            Dim errorCode = 10820
            Dim notSupportedEx = New NotSupportedException(errorMessage)
            notSupportedEx.Data.Add("QdvExceptionID", errorCode)
            Throw notSupportedEx
        End If

        Try
            Dim wbNomenclatures As IWorkbook
            Dim nomenclaturesValue As Byte() = _Estimate._InterfaceFrmEstimate.GetActiveNomenclaturesWorkbook()
            ' Nothing is treated as the nomenclatures worksheet not being displayed.
            If Not IsNothing(nomenclaturesValue) Then
                'opening workbook from memory
                wbNomenclatures = Factory.GetWorkbookSet.Workbooks.OpenFromMemory(nomenclaturesValue)
                ' Protection is removed from every sheet unless KeepProtected is set.
                If Not wbParameters.KeepProtected Then
                    For Each wsh As IWorksheet In wbNomenclatures.Worksheets
                        wsh.Unprotect("")
                    Next
                End If
                ' Headings and gridlines are set explicitly in both branches, whatever the
                ' stored workbook had.
                If wbParameters.ShowHeadingsAndGridlines Then
                    For Each wsh As IWorksheet In wbNomenclatures.Worksheets
                        wsh.WindowInfo.DisplayHeadings = True
                        wsh.WindowInfo.DisplayGridlines = True
                    Next

                Else
                    For Each wsh As IWorksheet In wbNomenclatures.Worksheets
                        wsh.WindowInfo.DisplayHeadings = False
                        wsh.WindowInfo.DisplayGridlines = False
                    Next
                End If
                Return wbNomenclatures
            Else
                Dim reason = "Nomenclatures worksheet must be displayed."
                Dim errorMessage = My.Resources.CannotCreateNomenclatures & vbCrLf & vbCrLf & reason
                Dim errorCode = 10983
                Dim notSupportedEx = New NotSupportedException(errorMessage)
                notSupportedEx.Data.Add("QdvExceptionID", errorCode)
                ' This is thrown inside the Try, so callers receive it as the inner exception
                ' of a QdvApiException with code 10820, not 10983.
                Throw notSupportedEx
            End If
        Catch ex As Exception
            Throw New QdvApiException (My.Resources.CannotCreateNomenclatures, 10820, ex)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Refresh data from the estimate.
    ''' </summary>
    Public Sub Refresh() Implements INomenclatures.Refresh
        'Getting the column mapping from the estimate again.
        _ColumnMappings = Nothing
    End Sub

    ''' <summary>
    ''' Translates a color for nomenclatures from estimate to api.
    ''' </summary>
    ''' <param name="color">Color id from estimate.</param>
    ''' <returns>Color id for api.</returns>
    Private Shared Function TranslateEstimateColorToNomenclatureColor(color As NomenclatureColorMarking) As ColorIdx
        Dim newColor As ColorIdx
        ' None and any unlisted value both map to CdC1Color1.
        Select Case color
            Case NomenclatureColorMarking.None
                newColor = ColorIdx.CdC1Color1
            Case NomenclatureColorMarking.Completion
                newColor = ColorIdx.CdC1Color5
            Case NomenclatureColorMarking.Knowledge
                newColor = ColorIdx.CdC1Color2
            Case NomenclatureColorMarking.Management
                newColor = ColorIdx.CdC1Color6
            Case NomenclatureColorMarking.MandatoryOption
                newColor = ColorIdx.CdC1Color8
            Case NomenclatureColorMarking.OptionalOption
                newColor = ColorIdx.CdC1Color7
            Case NomenclatureColorMarking.TestCondition
                newColor = ColorIdx.CdC1Color4
            Case NomenclatureColorMarking.Volume
                newColor = ColorIdx.CdC1Color3
            Case Else
                newColor = ColorIdx.CdC1Color1
        End Select
        Return newColor
    End Function

#Region "Private"
    ''' <summary>
    ''' Get the list of column mappings for nomenclatures.
    ''' </summary>
    ''' <returns>Link list of column mappings.</returns>
    Private Function GetColumnMappings() As List(Of IColumnMapping)
        Try
            'Masquage des colonnes et outil structuré
            'There can be 3 findings for a specific field with 3 different collumn names (with "_DataIsWrong" or "_SellingDataIsWrong" or "_SellingCoefficientFromOVH" appended)
            'theses 3 columns have to be masked in GDI and are not exposed by the API.

            Dim ret As New List(Of IColumnMapping)
            ' Only the nomenclatures view's column definitions are read.
            Dim map As Dictionary(Of System.String, ColumnDefiner) = _Estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.ViewNomen, True, "")
            For Each cd As ColumnDefiner In map.Values
                ' A column is exposed only if it is visible, not listed in
                ' MinutesFieldsNotToExposeToAPIs, and its ID contains none of the three flag
                ' suffixes. InStr returns 0 when the suffix is absent.
                If Not (cd.FieldFormat = FieldFormat.UnvisibleField Or cd.FieldFormat = FieldFormat.UnvisibleFieldWithContent) AndAlso Not _Estimate.MinutesFieldsNotToExposeToAPIs.Contains(cd.ColumnId) AndAlso (InStr(cd.ColumnId, "_DataIsWrong") = 0 And InStr(cd.ColumnId, "_SellingDataIsWrong") = 0 And InStr(cd.ColumnId, "_SellingCoefficientFromOVH") = 0) Then
                    Dim m As New QDVAPIFunctions.Mapping
                    m.PrivateFieldMnemonic = cd.ColumnId
                    m.PrivateFieldDisplayedName = cd.ShownName("")
                    Select Case cd.FieldFormat
                        ' Tool and Material formats are exposed as numeric fields.
                        Case FieldFormat.Decimal, FieldFormat.Integer, FieldFormat.Tool, FieldFormat.Material, FieldFormat.ReadOnlyDecimal
                            m.PrivateFieldType = TypeOfField.Numeric
                        Case FieldFormat.Text
                            m.PrivateFieldType = TypeOfField.Text
                        Case Else
                            m.PrivateFieldType = TypeOfField.Unknown
                    End Select
                    m.MustReadField = True
                    ' PositionOfField is 1-based. For example, 3 becomes 2, and 0 becomes -1,
                    ' which GetProperties treats as not included.
                    m.ColPosInExpanded = cd.PositionOfField - 1
                    m._Category=ColumnHelper.GetColumnCategoryFromDescriptor(cd)
                    ret.Add(m)
                End If
            Next
            Return ret
        Catch ex As Exception
            Throw New QdvApiException("Cannot get column mappings for the nomenclatures.", ErrorIDs.CannotGetColumnMappingsForNomenclatures, ex)
        End Try
    End Function
    
#End Region

End Class
