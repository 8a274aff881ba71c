' Describes one column of a table as a value type: the constructor normalises the incoming type
' name, parses it into PMColumnType, sizes text fields, takes the next number from the shared
' LastID counter and converts the raw default through GetDefaultValue. Conversion failures are
' reported to the owning PMApplication instead of being thrown. The DisplayOrder, FieldsDisplay
' and VirtualExpression setters rewrite the values they are given according to column and table
' rules. Derived properties such as IsComputed and IsVirtual read those stored values.
Imports ProMoPlus.Common

Public Structure PMColumn

	Public Enum AllowEntryE
		None = -1
		Read_Only = 0
		Read_Write = 1
		Delete_Only = 2
		Write_Only = 3
		ReadLicenseOnly = Read_Only
		NoLimits = Read_Write
		WriteLicenseOnly = Write_Only
	End Enum

	Public ReadOnly TableName As String
	Public ReadOnly ColumnName As String
	Public ReadOnly ID As Integer
	Public ReadOnly ColumnId As String
	Public ColumnAlias As String
	''' <summary>
	''' Shared by every PMColumn, so IDs number columns in construction order across all tables.
	''' </summary>
	Public Shared LastID As Integer
	Public ShownFieldName As String
	Public FieldSize As Integer
	Public ColumnType As PMColumnType
	Public Property DisplayOrder As Integer
		Get
			Return _displayOrder
		End Get
		Set
			_displayOrder = Value
			' Looked up on every assignment, so TableName must be a key of PMDesc.PMtables before
			' DisplayOrder is set.
			Dim tab = PMDesc.PMtables(TableName)
			If PMApplication.IsBuiltInColumn(ColumnName, TableName) AndAlso ColumnName <> "ltlabel" Then 'the only a writable built in column
				' On internal or virtual tables, "number" is forced to 0, and so is every other
				' built-in column except on the users and xlreports tables.
				If tab.IsInternalTable OrElse tab.IsVirtualTable Then
					If ColumnName = "number" Then
						Me._displayOrder = 0
					Else
						Select Case tab.TableName
							Case ListTableEnum.users.ToString(), ListTableEnum.xlreports.ToString() 'Do nothing
							Case Else : _displayOrder = 0
						End Select
					End If
				Else
					' Example: setting 0 on a built-in "number" column of an ordinary table stores
					' 1, while any other value is kept.
					If Value = 0 AndAlso ColumnName = "number" Then
						_displayOrder = 1 'Cannot Allow 0 for a built-in visible table. which will be used for percentComplete
					End If
				End If
			Else
				' Example: a user column on another table set to 0 stores 1, but set to -3 it
				' keeps -3, because negatives are clamped only on the main table.
				If Value < 0 AndAlso TableName = PMDesc.MainTableName Then
					_displayOrder = 0 'user defined columns cannot get negative orders.
				ElseIf Value = 0 AndAlso TableName <> PMDesc.MainTableName Then
					_displayOrder = 1
				End If
			End If
		End Set
	End Property

	Public Property FieldsDisplay As String
		Get
			Return _fieldsDisplay
		End Get
		Set(value As String)
			' Empty input falls back to the column itself, to "number" for a single table link,
			' and stays empty for a multiple table link.
			If String.IsNullOrEmpty(value) AndAlso Not (ColumnType = PMColumnType.type_tablelink Or ColumnType = PMColumnType.type_multipletablelink) Then
				_fieldsDisplay = ColumnName
			ElseIf String.IsNullOrEmpty(value) AndAlso ColumnType = PMColumnType.type_tablelink Then
				_fieldsDisplay = "number"
			Else
				_fieldsDisplay = value
			End If
		End Set
	End Property
	Private _fieldsDisplay As String

	Public RelatedTable As String
	Public Index As String
	Public ReadOnly Property IsProjectColumn As Boolean
		Get
			' Only TableName is lower-cased, so MainTableName must already be lower case for this
			' to match.
			Return TableName.ToLower() = PMDesc.MainTableName
		End Get
	End Property

	Public ReadOnly Property IsFilterColumn As Boolean
		Get
			Return TableName.ToLower() = "filters"
		End Get
	End Property

	Public DefaultValue As Object
	Public SQLFieldsDisplay As String
	Public TableAlias As String
	''' <summary>
	''' Boolean indicating if field is drawn from a list, like 
	'''  multipletablelink
	'''  tablelink
	'''  or numericlist
	''' </summary>
	Public HasList As Boolean
	Public ColumnWidth As Integer

	''' <summary>
	''' Boolean indicating if the data in this field is considered confidential and not to be shared when
	''' passing data to partners.
	''' </summary>
	Public IsConfidential As Boolean
	Public VirtualParams As String()
	Public QDVPermission As AllowEntryE
	Public IsHyperlink As Boolean
	Public SerieName As String
	Public ReadOnly Property IsComputed As Boolean
		Get
			Return Not String.IsNullOrEmpty(ComputedExpression)
		End Get
	End Property

	Public ComputedExpression As String
	Public ReadOnly Property IsEstimateWorkflow As Boolean
		Get
			Return ColumnName.StartsWith("ewf_")
		End Get
	End Property

	''' <summary>
	''' Quick Search is the advanced search ued by quick devis
	''' </summary>
	Public IsQuickSearchEnabled As Boolean

	Public ReadOnly Property SerieValueColumnAlias As String
		Get
			' List-backed columns and ntaccount columns other than "number" are addressed by name;
			' all others use their alias.
			Return If(HasList OrElse (TableName = "ntaccount" AndAlso ColumnName <> "number"), ColumnName, ColumnAlias)
		End Get
	End Property

	Public Property VirtualExpression As String
		Get
			Return _virtualExpression
		End Get
		Set(value As String)
			' Input is lower-cased and the stored expression is reset first, so any text that is
			' not a getntuserproperty call with at least two comma-separated arguments leaves
			' IsVirtual false.
			value = If(value, "").ToLower()
			_virtualExpression = ""
			If value.StartsWith("getntuserproperty(") Then
				Dim start = "getntuserproperty(".Length
				' Drops the closing character. Example: "GetNTUserProperty(a,b)" gives params
				' "a,b" and VirtualParams {"a","b"}.
				Dim params = value.Substring(start, value.Length - start - 1)
				Dim paramsAry = params.Split(","c)
				If paramsAry.Length > 1 Then
					_virtualExpression = value
					VirtualParams = New String() {paramsAry(0).ToLower(), paramsAry(1).ToLower()}
				End If
			End If
		End Set
	End Property
	Private _virtualExpression As String

	Public ReadOnly Property IsVirtual As Boolean
		Get
			Return Not String.IsNullOrEmpty(VirtualExpression)
		End Get
	End Property

	Private _PMapp As PMApplication

	Public Sub New(PMapp As PMApplication, tblName As String, colName As String, colID As String, shownFieldName As String, colType As String, fieldSize As Integer, defaultValue As Object)
		' Must be set before GetDefaultValue runs, because its error path reports through it.
		_PMapp = PMapp
		TableName = tblName
		ColumnName = colName
		ColumnId = colID
		ID = LastID
		' Only Nothing falls back to the column name; an empty string is kept.
		Me.ShownFieldName = If(shownFieldName, colName)
		If colType = "datetime" Then
			colType = "date"
		End If
		If colType = "text" OrElse colType = "hyperlink" Then
			If colType = "hyperlink" Then
				IsHyperlink = True
			End If

			colType = "varchar"
		End If
		' Case-sensitive parse of the "type_" name; an unknown type throws before LastID is
		' advanced.
		ColumnType = System.Enum.Parse(GetType(PMColumnType), "type_" & colType)
		Me.FieldSize = fieldSize
		If ColumnType = PMColumnType.type_varchar AndAlso Me.FieldSize < 1 Then
			Me.FieldSize = 250
		End If
		LastID += 1
		Me.DefaultValue = GetDefaultValue(defaultValue)
	End Sub

	''' <summary>
	''' Relies on ColumnType already being set. Types not listed here, such as table links, yield
	''' Nothing.
	''' </summary>
	Private Function GetDefaultValue(code As Object) As Object
		Try
			Select Case ColumnType
				Case PMColumnType.type_boolean
					Return CommonUtility.String2Boolean(CStr(code), False)
				Case PMColumnType.type_date
					' A missing date default is converted from the serial value 1.
					Return LorsaTro.Common.CommonUtility.FromExcelDate(CDbl(If(code, 1)))
				Case PMColumnType.type_float
					Return CDbl(If(code, 0.0))
				Case PMColumnType.type_integer
					Return CInt(If(code, 0))
				Case PMColumnType.type_varchar
					Return If(code, "")
			End Select
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
			_PMapp.AddNotPassedValidation(New PMInvalidDefaultValueException(If(code, ""), ColumnId))
		End Try
		Return Nothing
	End Function

	Public Overrides Function ToString() As String
		Return ColumnId
	End Function

	Private _displayOrder As Integer

	Public HAlign As SpreadsheetGear.HAlign
	Public Format As String
End Structure
