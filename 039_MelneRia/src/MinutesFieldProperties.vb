' Exposes one row of a field-definition worksheet as an IMinutesField, so each property is a view
' onto a fixed column of that row rather than a stored value. Getters read the cell's displayed
' Text and match it against localized resource strings to rebuild enum values, falling back to a
' default when the text is unknown. Setters first call ThrowOnFieldChangeNotAllowed for their
' column, then translate the value into the matching resource string and write the cell's Value.
' The field name and parent name also have lazily built multilingual objects whose change events
' copy their raw form into columns 35 and 36. Apart from those two objects nothing read from the
' sheet is cached, so edits made to the sheet elsewhere are seen at once by the getters.
Imports Ixdaza.UserApi.Fields
Imports Ixdaza.UserApi
Imports Ixdaza

''' <summary>
''' An instance is bound to a single row for its whole life: the worksheet and the row index are set
''' in the constructor and never reassigned.
''' </summary>
Public Class MinutesFieldProperties
	Implements Ixdaza.UserApi.Fields.IMinutesField

    ''' <summary>
    ''' Supplies the user-interface language code that the FieldName and ParentName setters pass to
    ''' the multilingual objects.
    ''' </summary>
    Private qdvApi As QDAPI.Common

    ''' <summary>
    ''' Together with _RowIdx, this names the row whose cells back every property; the Friend Sheet
    ''' and Row properties hand both out unchanged.
    ''' </summary>
    Private _Sheet As SpreadsheetGear.IWorksheet
    Private _RowIdx As Integer
    ''' <summary>
    ''' Stays Nothing until FieldNameMultilingual is first read; from then on the same object is
    ''' returned, and its PropertyChanged event writes back to column 35.
    ''' </summary>
    Private _FieldNameMultilingual As MultilanguageString = Nothing
    ''' <summary>
    ''' Stays Nothing until ParentNameMultilingual is first read; after that the same object is
    ''' reused, and its PropertyChanged event writes back to column 36.
    ''' </summary>
    Private _ParentNameMultilingual As MultilanguageString = Nothing

    ''' <summary>
    ''' Only api is checked for Nothing; sheet and rowIdx are stored as given, so a Nothing sheet
    ''' only fails when a property first touches _Sheet.
    ''' </summary>
    Public Sub New(ByVal sheet As SpreadsheetGear.IWorksheet, ByVal rowIdx As Integer, ByVal api As QDAPI.Common)
        _Sheet = sheet
		_RowIdx = rowIdx

        If api Is Nothing Then Throw New ArgumentNullException("api")

        Me.qdvApi = api
	End Sub

	''' <summary>
	''' Read-only: there is no setter, so this class never writes column 1 and never runs
	''' ThrowOnFieldChangeNotAllowed for it.
	''' </summary>
	Public ReadOnly Property Mnemonic As String Implements IMinutesField.Mnemonic
		Get
			Return _Sheet.Cells(_RowIdx, 1).Text
		End Get
	End Property

    ''' <summary>
    ''' Gives other code in the assembly the same backing worksheet; cells written through it do not
    ''' go through ThrowOnFieldChangeNotAllowed.
    ''' </summary>
    Friend ReadOnly Property Sheet As SpreadsheetGear.IWorksheet
        Get
            Return _Sheet
        End Get
    End Property

    Friend ReadOnly Property Row As Integer
        Get
            Return _RowIdx
        End Get
    End Property

	''' <summary>
	''' Actual displayed field name.
	''' </summary>
	Public Property FieldName As String Implements IMinutesField.FieldName
		Get
			' Reads Text, the formatted display string, while the setter writes Value; for a
			' formatted cell the two can differ, so a value set here may not read back character
			' for character.
			Return _Sheet.Cells(_RowIdx, 2).Text
		End Get
		Set(ByVal value As String)
			' Only column 2's permission is checked, although the multilingual update below can
			' also write column 35 through SyncNameFullVer.
			ThrowOnFieldChangeNotAllowed(2)

            ' The plain cell is written first; reading FieldNameMultilingual on the next line may
            ' create the object from column 35, so the new text is layered onto whatever
            ' translations that column already held.
            Me._Sheet.Cells(_RowIdx, 2).Value = value

            ' Update multilingual object
            Dim explicitCulture As String = Me.qdvApi.CommonSettings.UserInterfaceLanguageCode
            ' Stores the value under the current UI language only; any PropertyChanged this raises
            ' runs SyncNameFullVer, which copies the object's RawString into column 35.
            Me.FieldNameMultilingual.SetText(value, explicitCulture)
        End Set
	End Property

    ''' <summary>
    ''' Actual displayed field name as multilinguage string.
    ''' </summary>
    Public ReadOnly Property FieldNameMultilingual() As MultilanguageString Implements IMinutesField.FieldNameMultilingual
        Get
            ' Create new object
            If Me._FieldNameMultilingual Is Nothing Then
				' Column 35 holds the raw multilingual form that the MultilanguageString
				' constructor takes; because it is read only on first access, later edits made
				' directly to column 35 are not picked up by the cached object.
				Me._FieldNameMultilingual = New MultilanguageString(_Sheet.Cells(_RowIdx, 35).Text)
				' Attached once, inside the Nothing check, so repeated reads do not stack handlers
				' and each change rewrites column 35 a single time.
				AddHandler Me._FieldNameMultilingual.PropertyChanged, AddressOf SyncNameFullVer
			End If

			Return Me._FieldNameMultilingual
        End Get
    End Property

    ''' <summary>
    ''' Actual displayed parent name.
    ''' </summary>
    Public Property ParentName As String Implements IMinutesField.ParentName
		Get
			Return _Sheet.Cells(_RowIdx, 3).Text
		End Get
		Set(ByVal value As String)
			' As with FieldName, only column 3 is checked, while the multilingual update can also
			' reach column 36.
			ThrowOnFieldChangeNotAllowed(3)

            Me._Sheet.Cells(_RowIdx, 3).Value = value

            ' Update multilingual object
            Dim explicitCulture As String = Me.qdvApi.CommonSettings.UserInterfaceLanguageCode
            ' Mirrors FieldName: the text is set for the UI language, and any PropertyChanged that
            ' follows refreshes column 36 through SyncParentNameFullVer.
            Me.ParentNameMultilingual.SetText(value, explicitCulture)
        End Set
	End Property

    ''' <summary>
    ''' Actual displayed parent name as multilingual string.
    ''' </summary>
    Public ReadOnly Property ParentNameMultilingual() As MultilanguageString Implements IMinutesField.ParentNameMultilingual
        Get
            ' Create new object
            If Me._ParentNameMultilingual Is Nothing Then
				' Parsed once from column 36; later direct edits to that column are not reflected
				' in the cached object.
				Me._ParentNameMultilingual = New MultilanguageString(_Sheet.Cells(_RowIdx, 36).Text)
				' Attached only when the object is created, so each change writes column 36
				' exactly once.
				AddHandler Me._ParentNameMultilingual.PropertyChanged, AddressOf SyncParentNameFullVer
			End If
			
            Return Me._ParentNameMultilingual
        End Get
    End Property

	''' <summary>
	''' Comment of the field.
	''' </summary>
	Public Property Comment As String Implements IMinutesField.Comment
		Get
			Return _Sheet.Cells(_RowIdx, 4).Text
		End Get
		Set(ByVal value As String)
			ThrowOnFieldChangeNotAllowed(4)
			' Written as given, with no conversion or validation-list check.
			_Sheet.Cells(_RowIdx, 4).Value = value
		End Set
	End Property

	''' <summary>
	''' Defines the type of column the field takes.
	''' </summary>
	Public Property ColumnType As Ixdaza.CommonApi.FieldColumnType Implements IMinutesField.ColumnType
		Get
			' Column 5 holds localized display text rather than enum names, so the comparison
			' depends on the current resources; the first Case that matches wins.
			Select Case _Sheet.Cells(_RowIdx, 5).Text
				Case My.Resources.FieldManager_FieldTypeDate
					Return CommonApi.FieldColumnType.Date
                Case My.Resources.FieldManager_FieldTypeInteger
                    Return CommonApi.FieldColumnType.Integer
                Case My.Resources.FieldManager_FieldTypeDouble
					Return CommonApi.FieldColumnType.Double
				Case My.Resources.FieldManager_FieldTypeText
					Return CommonApi.FieldColumnType.Text
				Case My.Resources.FieldManager_FieldTypeList
					Return CommonApi.FieldColumnType.List
				Case My.Resources.FieldManager_FieldTypeList_KindName
					Return CommonApi.FieldColumnType.List_KindName
				Case My.Resources.FieldManager_FieldTypeList_NameKind
					Return CommonApi.FieldColumnType.List_NameKind
				Case My.Resources.FieldManager_FieldTypeList_NameOnly
					Return CommonApi.FieldColumnType.List_NameOnly
				Case My.Resources.FieldManager_FieldTypeList_TreeStructure
					Return CommonApi.FieldColumnType.TreeView
				Case My.Resources.FieldManager_FieldTypeExcel
					Return CommonApi.FieldColumnType.ExcelData
				Case My.Resources.FieldManager_FieldTypeWord
					Return CommonApi.FieldColumnType.Word
				Case My.Resources.FieldManager_FieldTypeOther
					Return CommonApi.FieldColumnType.Other
				' Unrecognised or empty text is reported as Double instead of raising an error;
				' for example, an empty cell reads back as FieldColumnType.Double.
				Case Else
					Return CommonApi.FieldColumnType.Double
			End Select
		End Get
		Set(ByVal value As Ixdaza.CommonApi.FieldColumnType)
			' The permission check runs before the value is translated, so even an unsupported
			' enum value throws when the column is locked.
			ThrowOnFieldChangeNotAllowed(5)
            Dim s As String
            Select Case value
                Case CommonApi.FieldColumnType.Date
                    s = My.Resources.FieldManager_FieldTypeDate
                Case CommonApi.FieldColumnType.Integer
                    s = My.Resources.FieldManager_FieldTypeInteger
                Case CommonApi.FieldColumnType.Double
                    s = My.Resources.FieldManager_FieldTypeDouble
                Case CommonApi.FieldColumnType.List_KindName
                    s = My.Resources.FieldManager_FieldTypeList_KindName
                Case CommonApi.FieldColumnType.List
                    s = My.Resources.FieldManager_FieldTypeList
                Case CommonApi.FieldColumnType.List_NameKind
                    s = My.Resources.FieldManager_FieldTypeList_NameKind
                Case CommonApi.FieldColumnType.List_NameOnly
                    s = My.Resources.FieldManager_FieldTypeList_NameOnly
                Case CommonApi.FieldColumnType.TreeView
                    s = My.Resources.FieldManager_FieldTypeList_TreeStructure
                Case CommonApi.FieldColumnType.Other
                    s = My.Resources.FieldManager_FieldTypeOther
                Case CommonApi.FieldColumnType.Text
                    s = My.Resources.FieldManager_FieldTypeText
                Case CommonApi.FieldColumnType.Word
                    s = My.Resources.FieldManager_FieldTypeWord
                Case CommonApi.FieldColumnType.ExcelData
                    s = My.Resources.FieldManager_FieldTypeExcel
                Case Else
                    ' An enum value with no resource string leaves the cell unchanged and returns
                    ' without any error.
                    Return
            End Select

            Dim rng = _Sheet.Cells(_RowIdx, 5)
            ' When the cell carries data validation, s is written only if it is one of the entries
            ' GetList splits out of Formula1; otherwise the write is skipped silently, so the
            ' caller cannot tell nothing changed. OrElse keeps Validation unread for cells without
            ' validation.
            If Not rng.HasValidation OrElse GetList(rng.Validation.Formula1).Contains(s) Then
                rng.Value = s
            End If
		End Set
	End Property

	''' <summary>
	''' Data that uses a listbox comma-separated.
	''' </summary>
	Public Property ListBoxData As String Implements IMinutesField.ListBoxData
		Get
			Return _Sheet.Cells(_RowIdx, 6).Text
		End Get
		Set(ByVal value As String)
			ThrowOnFieldChangeNotAllowed(6)
			' Stored as one string; this class neither splits it nor checks its entries.
			_Sheet.Cells(_RowIdx, 6).Value = value
		End Set
	End Property

	''' <summary>
	''' Name of the formula that is calculated for a row depending on a condition.
	''' </summary>
	Public Property ConditionalFormula As String Implements IMinutesField.ConditionalFormula
		Get
			' Column 8, one past Formula's column 7, even though Formula is declared after this
			' property.
			Return _Sheet.Cells(_RowIdx, 8).Text
		End Get
		Set(ByVal value As String)
			ThrowOnFieldChangeNotAllowed(8)
            _Sheet.Cells(_RowIdx, 8).Value = value
		End Set
	End Property

	''' <summary>
	''' Name of the formula that is calculated for a row.
	''' </summary>
	Public Property Formula As String Implements IMinutesField.Formula
		Get
			Return _Sheet.Cells(_RowIdx, 7).Text
		End Get
		Set(ByVal value As String)
			ThrowOnFieldChangeNotAllowed(7)
            _Sheet.Cells(_RowIdx, 7).Value = value
		End Set
	End Property

	''' <summary>
	''' Specifies if the field should be calculated in totals.
	''' </summary>
	Public Property ShowInTotals As CommonApi.FieldShowInTotalsKind Implements IMinutesField.ShowInTotals
		Get
            ' Any text other than the five resource strings, an empty cell included, reads as
            ' Nothing.
            Select Case _Sheet.Cells(_RowIdx, 10).Text
                Case My.Resources.FieldManager_TotalFormula
                    Return CommonApi.FieldShowInTotalsKind.Formula
                Case My.Resources.FieldManager_TotalNothing
                    Return CommonApi.FieldShowInTotalsKind.Nothing
                Case My.Resources.FieldManager_TotalSum
                    Return CommonApi.FieldShowInTotalsKind.Sum
                Case My.Resources.FieldManager_TotalMin
                    Return CommonApi.FieldShowInTotalsKind.Min
                Case My.Resources.FieldManager_TotalMax
                    Return CommonApi.FieldShowInTotalsKind.Max
                Case Else
                    Return CommonApi.FieldShowInTotalsKind.Nothing
            End Select
		End Get
		Set(ByVal value As Ixdaza.CommonApi.FieldShowInTotalsKind)
			ThrowOnFieldChangeNotAllowed(10)
            ' The empty initial value is never written: every Case either assigns a resource
            ' string or returns.
            Dim s As String = ""
            Select Case value
                Case CommonApi.FieldShowInTotalsKind.Max
                    s = My.Resources.FieldManager_TotalMax
                Case CommonApi.FieldShowInTotalsKind.Min
                    s = My.Resources.FieldManager_TotalMin
                Case CommonApi.FieldShowInTotalsKind.Nothing
                    s = My.Resources.FieldManager_TotalNothing
                Case CommonApi.FieldShowInTotalsKind.Formula
                    s = My.Resources.FieldManager_TotalFormula
                Case CommonApi.FieldShowInTotalsKind.Sum
                    s = My.Resources.FieldManager_TotalSum
                Case Else
                    Return
            End Select

            Dim rng = _Sheet.Cells(_RowIdx, 10)
            ' Same validation-list rule as ColumnType: when the list lacks s, the cell is left as
            ' it was and no error is raised.
            If Not rng.HasValidation OrElse GetList(rng.Validation.Formula1).Contains(s) Then
                rng.Value = s
            End If
		End Set
	End Property

	''' <summary>
	''' Specifies the name of the field replacing the target field regarding the shared name.
	''' </summary>
	Public Property ReplacementField As String Implements IMinutesField.ReplacementField
		Get
			Return _Sheet.Cells(_RowIdx, 9).Text
		End Get
		Set(ByVal value As String)
			ThrowOnFieldChangeNotAllowed(9)
            _Sheet.Cells(_RowIdx, 9).Value = value
		End Set
	End Property

	''' <summary>
	''' Text of the default value of the field.
	''' </summary>
	Public Property DefaultValue As String Implements IMinutesField.DefaultValue
		Get
			Return _Sheet.Cells(_RowIdx, 11).Text
		End Get
		Set(ByVal value As String)
			ThrowOnFieldChangeNotAllowed(11)
            _Sheet.Cells(_RowIdx, 11).Value = value
		End Set
	End Property

	''' <summary>
	''' Decides if the default value should be displayed in the fields.
	''' </summary>
	Public Property ShowDefaultValue As Boolean Implements IMinutesField.ShowDefaultValue
		Get
			' Only an exact match with the localized yes string counts as True; any other text,
			' including an empty cell, reads as False.
			Return _Sheet.Cells(_RowIdx, 12).Text = My.Resources.General_Yes
		End Get
		Set(ByVal value As Boolean)
			ThrowOnFieldChangeNotAllowed(12)
			' Writes the localized yes or no string, which the getter's comparison turns back into
			' the same Boolean.
			_Sheet.Cells(_RowIdx, 12).Value = If(value, My.Resources.General_Yes, My.Resources.General_No)
		End Set
	End Property

	''' <summary>
	''' Specifies whether the field is part of the cost or the selling price.
	''' </summary>
	Public Property PartOf As CommonApi.FieldIsPartOfKind Implements IMinutesField.PartOf
		Get
			Select Case _Sheet.Cells(_RowIdx, 13).Text
				Case My.Resources.FieldManager_IsPartOfNothing
					Return CommonApi.FieldIsPartOfKind.Nothing
				Case My.Resources.FieldManager_IsPartOfCost
                    Return CommonApi.FieldIsPartOfKind.Cost
                Case My.Resources.FieldManager_IsPartOfSelling
                    Return CommonApi.FieldIsPartOfKind.Selling
                Case Else
                    ' Unknown text falls back to Nothing, the same result as the explicit
                    ' IsPartOfNothing string.
                    Return CommonApi.FieldIsPartOfKind.Nothing
            End Select
		End Get
		Set(ByVal value As Ixdaza.CommonApi.FieldIsPartOfKind)
			ThrowOnFieldChangeNotAllowed(13)

            Dim s As String
            Select Case value
                Case CommonApi.FieldIsPartOfKind.Cost
                    s = My.Resources.FieldManager_IsPartOfCost
                Case CommonApi.FieldIsPartOfKind.Selling
                    s = My.Resources.FieldManager_IsPartOfSelling
                Case CommonApi.FieldIsPartOfKind.Nothing
                    s = My.Resources.FieldManager_IsPartOfNothing
                Case Else
                    Return
            End Select
            ' Written directly, without the validation-list check that ColumnType, ShowInTotals
            ' and EntryAllowed apply.
            _Sheet.Cells(_RowIdx, 13).Value = s
		End Set
	End Property

	''' <summary>
	''' If set to True, the field's value is not copied from its hosting row to its corresponding estimates while updating the current session.
	''' </summary>
	Public Property IgnoreFromDatabaseOfEstimate As Boolean Implements IMinutesField.IgnoreFromDatabaseOfEstimate
		Get
			' Column 14 uses the same yes/no convention as the other Boolean properties; anything
			' but yes reads as False.
			Return _Sheet.Cells(_RowIdx, 14).Text = My.Resources.General_Yes
		End Get
		Set(ByVal value As Boolean)
			ThrowOnFieldChangeNotAllowed(14)
			_Sheet.Cells(_RowIdx, 14).Value = If(value, My.Resources.General_Yes, My.Resources.General_No)
		End Set
	End Property

	''' <summary>
	''' Specifies if the field's value instantly replaces the existing value.
	''' When False the value is only replaced if the existing value is empty.
	''' </summary>
	Public Property ReplaceWhenUpdating As CommonApi.FieldReplaceWhenUpdatingKind Implements IMinutesField.ReplaceWhenUpdating
		Get
			' Column 15 reuses the general yes and no strings plus a separate WhenBlank string;
			' any other text, empty included, reads as NoReplace.
			Select Case _Sheet.Cells(_RowIdx, 15).Text
                Case My.Resources.General_Yes
                    Return CommonApi.FieldReplaceWhenUpdatingKind.Replace
                Case My.Resources.General_No
                    Return CommonApi.FieldReplaceWhenUpdatingKind.NoReplace
                Case My.Resources.WhenBlank
                    Return CommonApi.FieldReplaceWhenUpdatingKind.WhenBlank
                Case Else
                    Return CommonApi.FieldReplaceWhenUpdatingKind.NoReplace
			End Select
		End Get
		Set(ByVal value As Ixdaza.CommonApi.FieldReplaceWhenUpdatingKind)
			ThrowOnFieldChangeNotAllowed(15)

			Dim s As String
            Select Case value
                Case CommonApi.FieldReplaceWhenUpdatingKind.NoReplace
                    s = My.Resources.General_No
                Case CommonApi.FieldReplaceWhenUpdatingKind.WhenBlank
                    s = My.Resources.WhenBlank
                Case CommonApi.FieldReplaceWhenUpdatingKind.Replace
                    s = My.Resources.General_Yes
                Case Else
                    Return
            End Select
            ' Written without a validation-list check; the three strings written here are the
            ' three the getter recognises.
            _Sheet.Cells(_RowIdx, 15).Value = s
		End Set
	End Property

	''' <summary>
	''' Specifies if the field is identified by value.
	''' </summary>
	Public Property UniqueField As Boolean Implements IMinutesField.UniqueField
		Get
			Return _Sheet.Cells(_RowIdx, 16).Text = My.Resources.General_Yes
		End Get
		Set(ByVal value As Boolean)
			ThrowOnFieldChangeNotAllowed(16)
			_Sheet.Cells(_RowIdx, 16).Value = If(value, My.Resources.General_Yes, My.Resources.General_No)
		End Set
	End Property

	''' <summary>
	''' Specifies the name of the field which summary should be calculated in the field.
	''' </summary>
	Public Property ProgressField As String Implements IMinutesField.ProgressField
		Get
			Return _Sheet.Cells(_RowIdx, 17).Text
		End Get
		Set(ByVal value As String)
			ThrowOnFieldChangeNotAllowed(17)
			_Sheet.Cells(_RowIdx, 17).Value = value
		End Set
	End Property

	''' <summary>
	''' Text of the type of progress to be shown in progress.
	''' </summary>
	Public Property ProgressStatement As Integer Implements IMinutesField.ProgressStatement
		Get
			' The cell holds nothing, the literal text "Estimate", or an integer written as text;
			' an empty cell reads as 0 and "Estimate" as 1.
			Select Case _Sheet.Cells(_RowIdx, 18).Text
				Case vbNullString
					Return 0
				Case ""
					Return 0
				' Unlike the other columns this literal is not taken from the resources, so it
				' matches the same way under every UI language.
				Case "Estimate"
					Return 1
				Case Else
					' Any other text goes through Integer.Parse with the current culture, which
					' throws FormatException for non-numeric text; for example "3" reads as 3.
					Return Integer.Parse(_Sheet.Cells(_RowIdx, 18).Text)
			End Select
		End Get
		Set(ByVal value As Integer)
			ThrowOnFieldChangeNotAllowed(18)

			Dim newVal As String = ""
			' Inverse of the getter: 0 writes an empty cell, 1 writes "Estimate", and any other
			' number is written as digits, e.g. 3 becomes "3" and -2 becomes "-2"; each reads back
			' as the same integer.
			Select Case value
				Case 0
					newVal = ""
				Case 1
					newVal = "Estimate"
				Case Else
					newVal = value.ToString()
			End Select

			_Sheet.Cells(_RowIdx, 18).Value = newVal
		End Set
	End Property

	''' <summary>
	''' Specifies if and by which the subrows of the hosting row should be summarized
	''' </summary>
	Public Property ShowRowsGrouped As CommonApi.FieldShowRowsGroupedKind Implements IMinutesField.ShowRowsGrouped
		Get
			' Min and Max are stored with the FieldManager_TotalMin and FieldManager_TotalMax
			' strings that ShowInTotals also uses; unknown text reads as Nothing.
			Select Case _Sheet.Cells(_RowIdx, 19).Text
                Case My.Resources.FieldManager_GroupNothing
                    Return CommonApi.FieldShowRowsGroupedKind.Nothing
                Case My.Resources.FieldManager_GroupSum
                    Return CommonApi.FieldShowRowsGroupedKind.Sum
                Case My.Resources.FieldManager_GroupFormula
                    Return CommonApi.FieldShowRowsGroupedKind.Formula
                Case My.Resources.FieldManager_GroupSpecialFormula
                    Return CommonApi.FieldShowRowsGroupedKind.SpecialFOrmula
                Case My.Resources.FieldManager_GroupShowValue
                    Return CommonApi.FieldShowRowsGroupedKind.ShowValue
                Case My.Resources.FieldManager_GroupShowAndEditValue
                    Return CommonApi.FieldShowRowsGroupedKind.ShowAndEditValue
                Case My.Resources.FieldManager_TotalMin
                    Return CommonApi.FieldShowRowsGroupedKind.Min
                Case My.Resources.FieldManager_TotalMax
                    Return CommonApi.FieldShowRowsGroupedKind.Max
                Case Else
                    Return CommonApi.FieldShowRowsGroupedKind.Nothing
			End Select
		End Get
		Set(ByVal value As Ixdaza.CommonApi.FieldShowRowsGroupedKind)
			ThrowOnFieldChangeNotAllowed(19)

            Dim s As String
            Select Case value
                Case CommonApi.FieldShowRowsGroupedKind.Formula
                    s = My.Resources.FieldManager_GroupFormula
                Case CommonApi.FieldShowRowsGroupedKind.Nothing
                    s = My.Resources.FieldManager_GroupNothing
                Case CommonApi.FieldShowRowsGroupedKind.ShowAndEditValue
                    s = My.Resources.FieldManager_GroupShowAndEditValue
                Case CommonApi.FieldShowRowsGroupedKind.ShowValue
                    s = My.Resources.FieldManager_GroupShowValue
                Case CommonApi.FieldShowRowsGroupedKind.SpecialFOrmula
                    s = My.Resources.FieldManager_GroupSpecialFormula
                Case CommonApi.FieldShowRowsGroupedKind.Sum
                    s = My.Resources.FieldManager_GroupSum
                Case CommonApi.FieldShowRowsGroupedKind.Max
                    ' Uses the totals strings, so the getter's TotalMax and TotalMin cases map the
                    ' value back to Max and Min.
                    s = My.Resources.FieldManager_TotalMax
                Case CommonApi.FieldShowRowsGroupedKind.Min
                    s = My.Resources.FieldManager_TotalMin
                Case Else
                    Return
            End Select
            ' Written without a validation-list check.
            _Sheet.Cells(_RowIdx, 19).Value = s
		End Set
	End Property

	''' <summary>
	''' Specifies the formula name for the agregation of the insides of the grouped rows.
	''' </summary>
	Public Property SpecialFormula As String Implements IMinutesField.SpecialFormula
		Get
			Return _Sheet.Cells(_RowIdx, 20).Text
		End Get
		Set(ByVal value As String)
			ThrowOnFieldChangeNotAllowed(20)
			' Written as given; this class does not check that the named formula exists.
			_Sheet.Cells(_RowIdx, 20).Value = value
		End Set
	End Property

	''' <summary>
	''' Specifies if the value of the field should be reported in all the tasks that are in the same group (from the same parent line).
	''' </summary>
	Public Property CopyInsideGroup As Boolean Implements IMinutesField.CopyInsideGroup
		Get
			' Column 21, yes/no convention: anything but the localized yes reads as False.
			Return _Sheet.Cells(_RowIdx, 21).Text = My.Resources.General_Yes
		End Get
		Set(ByVal value As Boolean)
			ThrowOnFieldChangeNotAllowed(21)
			_Sheet.Cells(_RowIdx, 21).Value = If(value, My.Resources.General_Yes, My.Resources.General_No)
		End Set
	End Property

	''' <summary>
	''' Specifies if the value of the field should be reported in all the tasks that are in the same set (from a parent up row of the same level)
	''' </summary>
	Public Property CopyInsideSet As Boolean Implements IMinutesField.CopyInsideSet
		Get
			' Column 22, same yes/no convention as CopyInsideGroup.
			Return _Sheet.Cells(_RowIdx, 22).Text = My.Resources.General_Yes
		End Get
		Set(ByVal value As Boolean)
			ThrowOnFieldChangeNotAllowed(22)
            _Sheet.Cells(_RowIdx, 22).Value = If(value, My.Resources.General_Yes, My.Resources.General_No)
		End Set
	End Property

	''' <summary>
	''' Specifies if the value should be shown in the entire line.
	''' </summary>
	Public Property VisibleInEstimate As Boolean Implements IMinutesField.VisibleInEstimate
		Get
			Return _Sheet.Cells(_RowIdx, 23).Text = My.Resources.General_Yes
		End Get
		Set(ByVal value As Boolean)
			ThrowOnFieldChangeNotAllowed(23)
			_Sheet.Cells(_RowIdx, 23).Value = If(value, My.Resources.General_Yes, My.Resources.General_No)
		End Set
	End Property

	''' <summary>
	''' Specifies if the value should be shown in the lines in Progress.
	''' </summary>
	Public Property VisibleInProgress As Boolean Implements IMinutesField.VisibleInProgress
		Get
			Return _Sheet.Cells(_RowIdx, 24).Text = My.Resources.General_Yes
		End Get
		Set(ByVal value As Boolean)
			ThrowOnFieldChangeNotAllowed(24)
			_Sheet.Cells(_RowIdx, 24).Value = If(value, My.Resources.General_Yes, My.Resources.General_No)
		End Set
	End Property

	''' <summary>
	''' Specifies where there field is visible.
	''' </summary>
	Public Property Allowed As CommonApi.FieldAllowedView Implements IMinutesField.Allowed
		Get
			' Besides its own strings, the getter accepts the general yes as
			' MinutesAndNomenclature and no as NotAllowed; the setter never writes yes or no, so
			' such a cell is rewritten to the dedicated string on its next set.
			Select Case _Sheet.Cells(_RowIdx, 25).Text
				Case My.Resources.FieldManager_AllowedBoth, My.Resources.General_Yes
					Return CommonApi.FieldAllowedView.MinutesAndNomenclature
				Case My.Resources.FieldManager_AllowedMinutes
					Return CommonApi.FieldAllowedView.Minutes
				Case My.Resources.FieldManager_AllowedNomenclatures
					Return CommonApi.FieldAllowedView.Nomenclature
                Case My.Resources.FieldManager_AllowedNone, My.Resources.General_No
                    Return CommonApi.FieldAllowedView.NotAllowed
                Case My.Resources.FieldManager_AllowedReports
                    Return CommonApi.FieldAllowedView.Reports
                Case Else
                    Return CommonApi.FieldAllowedView.NotAllowed
			End Select
		End Get
		Set(ByVal value As Ixdaza.CommonApi.FieldAllowedView)
			' The check for column 25 runs before the enum is translated.
			ThrowOnFieldChangeNotAllowed(25)

			Dim s As String
			Select Case value
				Case CommonApi.FieldAllowedView.MinutesAndNomenclature
					s = My.Resources.FieldManager_AllowedBoth
				Case CommonApi.FieldAllowedView.Minutes
					s = My.Resources.FieldManager_AllowedMinutes
				Case CommonApi.FieldAllowedView.NotAllowed
					s = My.Resources.FieldManager_AllowedNone
				Case CommonApi.FieldAllowedView.Nomenclature
					s = My.Resources.FieldManager_AllowedNomenclatures
                Case CommonApi.FieldAllowedView.Reports
                    s = My.Resources.FieldManager_AllowedReports
                Case Else
                    Return
            End Select

            ' Written directly, without the validation-list check that EntryAllowed applies to
            ' column 26.
            _Sheet.Cells(_RowIdx, 25).Value = s
		End Set
	End Property

	''' <summary>
	''' Specifies if the field is enabled for entry (editable).
	''' </summary>
	Public Property EntryAllowed As CommonApi.FieldEntryAllowedView Implements IMinutesField.EntryAllowed
		Get
			' Like Allowed, the general yes and no are also accepted here, as
			' MinutesAndNomenclature and NotAllowed; the WBS variants each have their own string,
			' and unknown text reads as NotAllowed.
			Select Case _Sheet.Cells(_RowIdx, 26).Text
				Case My.Resources.FieldManager_AllowedBoth, My.Resources.General_Yes
					Return CommonApi.FieldEntryAllowedView.MinutesAndNomenclature
				Case My.Resources.FieldManager_AllowedMinutes
					Return CommonApi.FieldEntryAllowedView.Minutes
				Case My.Resources.FieldManager_AllowedNomenclatures
					Return CommonApi.FieldEntryAllowedView.Nomenclature
                Case My.Resources.FieldManager_AllowedWBS
                    Return CommonApi.FieldEntryAllowedView.WBS
                Case My.Resources.FieldManager_AllowedWBSNoPropagation
                    Return CommonApi.FieldEntryAllowedView.WBSNoPropagation
                Case My.Resources.FieldManager_AllowedWBSAndMinutes
                    Return CommonApi.FieldEntryAllowedView.WBSAndMinutes
                Case My.Resources.FieldManager_AllowedWBSAndMinutesNoPropagation
                    Return CommonApi.FieldEntryAllowedView.WBSAndMinutesNoPropagation
                Case My.Resources.FieldManager_AllowedWBSAndMinutesPriority
                    Return CommonApi.FieldEntryAllowedView.WBSAndMinutesPriority
                Case My.Resources.FieldManager_AllowedWBSAndMinutesPriorityNoPropagation
                    Return CommonApi.FieldEntryAllowedView.WBSAndMinutesPriorityNoPropagation
                Case My.Resources.FieldManager_AllowedNone, My.Resources.General_No
                    Return CommonApi.FieldEntryAllowedView.NotAllowed
                Case Else
                    Return CommonApi.FieldEntryAllowedView.NotAllowed
            End Select
		End Get
		Set(ByVal value As Ixdaza.CommonApi.FieldEntryAllowedView)
			' The check for column 26 runs before the enum is translated.
			ThrowOnFieldChangeNotAllowed(26)

			Dim s As String
			Select Case value
				Case CommonApi.FieldEntryAllowedView.MinutesAndNomenclature
					s = My.Resources.FieldManager_AllowedBoth
				Case CommonApi.FieldEntryAllowedView.Minutes
					s = My.Resources.FieldManager_AllowedMinutes
				Case CommonApi.FieldEntryAllowedView.NotAllowed
					s = My.Resources.FieldManager_AllowedNone
				Case CommonApi.FieldEntryAllowedView.Nomenclature
					s = My.Resources.FieldManager_AllowedNomenclatures
				Case CommonApi.FieldEntryAllowedView.WBSAndMinutes
					s = My.Resources.FieldManager_AllowedWBSAndMinutes
				Case CommonApi.FieldEntryAllowedView.WBSAndMinutesNoPropagation
					s = My.Resources.FieldManager_AllowedWBSAndMinutesNoPropagation
				Case CommonApi.FieldEntryAllowedView.WBS
					s = My.Resources.FieldManager_AllowedWBS
				Case CommonApi.FieldEntryAllowedView.WBSNoPropagation
					s = My.Resources.FieldManager_AllowedWBSNoPropagation
				Case CommonApi.FieldEntryAllowedView.WBSAndMinutesPriority
					s = My.Resources.FieldManager_AllowedWBSAndMinutesPriority
				Case CommonApi.FieldEntryAllowedView.WBSAndMinutesPriorityNoPropagation
					s = My.Resources.FieldManager_AllowedWBSAndMinutesPriorityNoPropagation
                Case Else
                    Return
            End Select

            Dim rng = _Sheet.Cells(_RowIdx, 26)
            ' Same validation-list rule as ColumnType: a string missing from the cell's list is
            ' silently not written.
            If Not rng.HasValidation OrElse GetList(rng.Validation.Formula1).Contains(s) Then
                rng.Value = s
            End If
		End Set
	End Property

	''' <summary>
	''' Specifies if the fields should be loaded to BAT and PHO articles.
	''' </summary>
	Public Property ForNomenclaturesOnly As Boolean Implements IMinutesField.ForNomenclaturesOnly
		Get
			' Column 31; this class touches neither columns 27 to 30 nor column 33.
			Return _Sheet.Cells(_RowIdx, 31).Text = My.Resources.General_Yes
		End Get
		Set(ByVal value As Boolean)
			ThrowOnFieldChangeNotAllowed(31)
			_Sheet.Cells(_RowIdx, 31).Value = If(value, My.Resources.General_Yes, My.Resources.General_No)
		End Set
	End Property

	''' <summary>
	''' Specifies if the fields should be used as differentiator for BAT and PHO articles.
	''' </summary>
	Public Property DifferentiatorForArticles As Boolean Implements IMinutesField.DifferentiatorForArticles
		Get
			Return _Sheet.Cells(_RowIdx, 32).Text = My.Resources.General_Yes
		End Get
		Set(ByVal value As Boolean)
			ThrowOnFieldChangeNotAllowed(32)
            _Sheet.Cells(_RowIdx, 32).Value = If(value, My.Resources.General_Yes, My.Resources.General_No)
		End Set
	End Property

	''' <summary>
	''' Specifies if the field is shared globally to all lines
	''' </summary>
	Public Property SharedField As Boolean Implements IMinutesField.SharedField
		Get
			' Column 34, same yes/no convention as the other Boolean properties.
			Return _Sheet.Cells(_RowIdx, 34).Text = My.Resources.General_Yes
		End Get
		Set(ByVal value As Boolean)

			ThrowOnFieldChangeNotAllowed(34)

			_Sheet.Cells(_RowIdx, 34).Value = If(value, My.Resources.General_Yes, My.Resources.General_No)
		End Set
	End Property

	''' <summary>
	''' Creates a list from the given string separated by standard list separator
	''' </summary>
	Private Function GetList(ByVal Str As String) As List(Of String)
		' Splits on QDAPI.Common.ListSeparator without trimming, so entries keep any surrounding
		' spaces and must equal s exactly; Str must not be Nothing.
		Return Str.Split(QDAPI.Common.ListSeparator).ToList
	End Function

	''' <summary>
	''' Returns whether the field can be changed for the specified column, i.e. the column is neither hidden nor marked as not allowed.
	''' </summary>
	Private Function FieldAllowed(ByVal Column As Integer) As Boolean
		' A column counts as locked when the entire column is hidden, or when this row's cell is
		' filled with frmFieldManager.HideColor; the hidden test comes first, and the colors are
		' compared through ToArgb, so alpha has to match as well.
		If _Sheet.Cells(_RowIdx, Column).EntireColumn.Hidden Then
			Return False

		ElseIf _Sheet.Cells(_RowIdx, Column).Interior.Color.ToArgb = frmFieldManager.HideColor.ToArgb Then
			Return False

		Else
			' Visible columns with any other fill are treated as editable.
			Return True

		End If
	End Function

	''' <summary>
	''' Every setter calls this before touching the sheet, so a locked column raises the exception
	''' with its cell, and any multilingual object, left unchanged.
	''' </summary>
	Private Sub ThrowOnFieldChangeNotAllowed(columnIndex As Integer)
		If Not FieldAllowed(columnIndex) Then
			Dim columnName As String = ""
			' columnIndex is a plain integer, so it is checked against frmFieldManager.Cols before
			' conversion; an index that is not a Cols member leaves the name empty, and the
			' message then ends with the colon.
			If System.Enum.IsDefined(GetType(frmFieldManager.Cols), columnIndex) Then
				' The name comes from treating the column index as a Cols value, so the message
				' names the right property only when Cols values equal the column numbers the
				' setters pass.
				columnName = ColumnIndexToPropertyName(CType(System.Enum.ToObject(GetType(frmFieldManager.Cols), columnIndex), frmFieldManager.Cols))
			End If

			' Code 510 travels with the exception alongside the message that names the property.
			Throw New Ixdaza.UserApi.IxdazaApiException(String.Format("Modifying the field property is not allowed: {0}", columnName), 510)
		End If
	End Sub

	''' <summary>
	''' Maps a Cols value to the public property name backed by that column; it is Shared, so it
	''' needs no instance, and a value without a Case returns an empty string.
	''' </summary>
	Friend Shared Function ColumnIndexToPropertyName(columnIndex As frmFieldManager.Cols) As String
		Dim columnName As String = ""
		Select Case columnIndex
			Case frmFieldManager.Cols.Mnemonic
				columnName = "Mnemonic"
			Case frmFieldManager.Cols.ShownName
				columnName = "FieldName"
			Case frmFieldManager.Cols.ShownNameFull
				columnName = "FieldNameMultilingual"
			Case frmFieldManager.Cols.ParentName
				columnName = "ParentName"
			Case frmFieldManager.Cols.ParentNameFull
				columnName = "ParentNameMultilingual"
			Case frmFieldManager.Cols.Comment
				columnName = "Comment"
			Case frmFieldManager.Cols.FieldType
				columnName = "ColumnType"
			Case frmFieldManager.Cols.ListboxData
				columnName = "ListBoxData"
			Case frmFieldManager.Cols.Formula
				columnName = "Formula"
			Case frmFieldManager.Cols.ConditionalFormula
				columnName = "ConditionalFormula"
			Case frmFieldManager.Cols.Replacement
				columnName = "ReplacementField"
			Case frmFieldManager.Cols.ShowInTotal
				columnName = "ShowInTotals"
			Case frmFieldManager.Cols.DefaultValue
				columnName = "DefaultValue"
			Case frmFieldManager.Cols.ShowDefaultValue
				columnName = "ShowDefaultValue"
			Case frmFieldManager.Cols.IsPartOf
				columnName = "PartOf"
			Case frmFieldManager.Cols.TakeHostingRow
				' The names differ here, so this table, not matching by name, is what links
				' TakeHostingRow to IgnoreFromDatabaseOfEstimate.
				columnName = "IgnoreFromDatabaseOfEstimate"
			Case frmFieldManager.Cols.ReplaceWhenUpdating
				columnName = "ReplaceWhenUpdating"
			Case frmFieldManager.Cols.UniqueField
				columnName = "UniqueField"
			Case frmFieldManager.Cols.ProgressField
				columnName = "ProgressField"
			Case frmFieldManager.Cols.ProgressLevel
				columnName = "ProgressStatement"
			Case frmFieldManager.Cols.ShowInGroup
				columnName = "ShowRowsGrouped"
			Case frmFieldManager.Cols.FormulaOnGroup
				columnName = "SpecialFormula"
			Case frmFieldManager.Cols.CopyAccrossGroup
				columnName = "CopyInsideGroup"
			Case frmFieldManager.Cols.CopyAccrossSet
				columnName = "CopyInsideSet"
			Case frmFieldManager.Cols.VisibleInEstimate
				columnName = "VisibleInEstimate"
			Case frmFieldManager.Cols.VisibleInProgress
				columnName = "VisibleInProgress"
			Case frmFieldManager.Cols.Allowed
				columnName = "Allowed"
			Case frmFieldManager.Cols.AllowEntry
				columnName = "EntryAllowed"
			Case frmFieldManager.Cols.Visible
				columnName = "Visible"
			Case frmFieldManager.Cols.ForNomenOnly
				columnName = "ForNomenclaturesOnly"
			Case frmFieldManager.Cols.DifferentiatorForArticles
				columnName = "DifferentiatorForArticles"
			Case frmFieldManager.Cols.SharedField
				columnName = "SharedField"
		End Select

		Return columnName
	End Function

	''' <summary>
	''' Handler for the name object's PropertyChanged, declared without parameters, which VB's
	''' relaxed delegate conversion allows; _FieldNameMultilingual is assigned before the handler is
	''' attached, so it is never Nothing when this runs.
	''' </summary>
	Private Sub SyncNameFullVer()
		_Sheet.Cells(_RowIdx, 35).Value = _FieldNameMultilingual.RawString
	End Sub

	''' <summary>
	''' Same as SyncNameFullVer for the parent name: the object's RawString is copied into column 36
	''' after each change.
	''' </summary>
	Private Sub SyncParentNameFullVer()
		_Sheet.Cells(_RowIdx, 36).Value = _ParentNameMultilingual.RawString
	End Sub
End Class
