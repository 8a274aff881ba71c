' Wraps one spreadsheet cell as a form control whose selections are held in a
' code-to-display-value dictionary. Its settings and saved state live in a separate definition
' row, read through the PMCtlDefCol column offsets. AddValue, AddValues and RemoveValue change the
' dictionary and then write two things: the raw stored value into the definition row's ValueRead
' column, and formatted display text into the control cell. Both writes go through low-level
' IValues setters. Other members read this state to build SQL filter fragments, parameter strings
' and a TreeView. Members that lock, format or recolor the cell wrap their changes in an
' unprotect/re-protect pair on the parent sheet.
Imports System.Drawing
Imports System.Windows.Forms
Imports SpreadsheetGear

Public Class PMControl

    ' These numbers are the column ID where the definitions in C50 are in the form of Name/Value pair
    Enum PMCtlDefCol
        Name = 0
        TabIndex = 1
        Size = 2
        ValueRead = 3
        Table = 4
        IDfieldInProjects = 5
        FieldDisplayed = 6
        Serie = 7
        DefaultValue = 8
        Mandatory = 9
        LinkedToControl = 10
        Visible = 11
        Enabled = 12
        OverwriteValue = 13
        HasBeenSetOnce = 14
        BackColor = 15
        ForeColor = 16
        FontStyle = 17
        FilterConditions = 18
        IsConfidential = 19
        VirtualExpression = 20
        OldValue = 21
        IsChanged = 22
        FilterField = 23
        IsEnabledForOldVersions = 24
    End Enum

    Public Sub New(PMapp As PMApplication, _
                   parent As IWorksheet, _
                   defRow As IRange, _
                   name As String, _
                   tabIndex As Integer, _
                   table As String, _
                   IDfield As String, _
                   targetField As String, _
                   cell As IRange, _
                   defCode As Object, _
                   enabled As Boolean)
        _PMapp = PMapp
        Me.Parent = parent
        Me.DefRow = defRow
        _Ivalues = defRow.Worksheet
        _DefRowIdx = defRow.Row
        Me.ControlName = name
        ' The control name must start with a PMControlType member name followed by "_", for
        ' example "COMBOLIST_Client". Without an underscore IndexOf returns -1 and Substring
        ' throws, and an unknown prefix makes Enum.Parse throw.
        Me.Type = CType([Enum].Parse(GetType(PMControlType), name.Substring(0, name.IndexOf("_"))), PMControlType)
        Me.HasList = Me.Type = PMControlType.COMBOLIST OrElse Me.Type = PMControlType.CHECKEDLISTBOX
        Me.TabIndex = tabIndex
        ' Table and column names are lowercased here so that ColumnID, IsProjectControl and the
        ' filter SQL can compare them as plain strings.
        Me.TableName = If(String.IsNullOrEmpty(table), String.Empty, table.ToLower)
        Me.ColumnName = If(String.IsNullOrEmpty(IDfield), String.Empty, IDfield.Replace("[", "").Replace("]", "").ToLower)

        Me.Cell = cell
        ' The address covers the whole merged area, while Cell keeps the single range that was
        ' passed in.
        Me.CellAddress = cell.EntireMergeArea.Address
        _CellIvalues = cell.Worksheet
        _CellRoxIdx = cell.Row
        _CellColIdx = cell.Column
        ' This separator joins several display values in GetCellDisplayValue: wrapped cells show
        ' one value per line, others show "A|B".
        Me._ValueSep = If(cell.WrapText, vbCrLf, "|")
        ' A number format such as "0.00%" marks the control as a percentage field.
        _isPercentage = (cell.NumberFormat.EndsWith("%"))

        ' Populates the _defaultCode
        SetDefaultValue(defCode, defCode)

        ' The shared counter gives each new instance the next number, so the first control created
        ' gets ID 1.
        LastID = LastID + 1
        ID = LastID

        Select Case Me.Type
            Case PMControlType.MULTIPLELIST, PMControlType.TREEVIEW
                IsMultipleList = True
        End Select
    End Sub

    Public ID As Integer
    Public Shared LastID As Integer
    ' Dictionnaire des valeurs possibles
    Private _values As New Dictionary(Of Object, Object)
    Private _valueSep As String
    ' Background color of controls when in ReadMode
    Public Shared BackgroundColorReadMode As System.Drawing.Color
    ' Define if we can see the PMControl in Data Entry
    Public IsActive As Boolean = True

    ''' <summary>
    ''' For example, table "projects" and column "client" give "projects.client". FilterCondition
    ''' uses this text as the relation source.
    ''' </summary>
    Public ReadOnly Property ColumnID As String
        Get
            Return (TableName & "." & ColumnName).ToLower
        End Get
    End Property

    ''' <summary>
    ''' List controls key their series values by the raw column name, and other controls use
    ''' ColumnAlias, which is assigned outside this class.
    ''' </summary>
    Public ReadOnly Property SerieValueColumnAlias As String
        Get
            Return If(HasList, ColumnName.ToLower, ColumnAlias)
        End Get
    End Property

    ''' <summary>
    ''' Locks or unlocks the cell and recolors it. Text boxes can only be edited on the main-table
    ''' sheet or the filters sheet, and BUILT controls can never be edited.
    ''' </summary>
    Public Sub SetEditableAndColors(inEditMode As Boolean)
        Dim editable As Boolean = inEditMode AndAlso Me.Enabled AndAlso
                                  (Me.Type <> PMControlType.TEXTBOX OrElse TableName = PMDesc.MainTableName OrElse IsFilterControl) AndAlso
                                  Me.Type <> PMControlType.BUILT

        'Protection de la sheet.
        Dim cellHaveBeenLocked As Boolean = Me.UnProtectContents

        Try

            Me.Cell.Locked = Not editable

            'Modification des couleurs en mode création / modification
            If Not inEditMode AndAlso Me.IsHyperlink Then
                ' In read mode a hyperlink shows in blue, and every other case uses the configured
                ' foreground color.
                Me.Cell.Font.Color = SpreadsheetGear.Colors.Blue
            Else
                Me.Cell.Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(Me.ForeColor)
            End If

            ' Cells that cannot be edited all share the read-mode background set on the shared
            ' field, whatever their own BackColor is.
            Me.Cell.Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(If(editable, Me.BackColor, PMControl.BackgroundColorReadMode))

        Finally

            'Protection de la sheet.
            Me.ProtectContents(cellHaveBeenLocked)

        End Try

    End Sub

#Region " Private Property "

    ' ValueSet From Cell
    Private _cellIvalues As SpreadsheetGear.Advanced.Cells.IValues
    ' These two are in 1-based
    Private _cellRoxIdx As Integer
    Private _cellColIdx As Integer

    ''' <summary>
    ''' Writes the display value into the control cell by its runtime type. Nothing clears the cell
    ''' through the range, and types not listed, such as Boolean, are not written.
    ''' </summary>
    Private Sub SetControlProperty(functionName As String, ByVal newValue As Object)
        If newValue Is Nothing Then
            Cell.Value = newValue
        ElseIf TypeOf newValue Is String Then
            _cellIvalues.SetText(_cellRoxIdx, _cellColIdx, CType(newValue, String))
        ElseIf TypeOf newValue Is Double Then
            _cellIvalues.SetNumber(_cellRoxIdx, _cellColIdx, CType(newValue, Double))
        ElseIf TypeOf newValue Is Integer Then
            _cellIvalues.SetNumber(_cellRoxIdx, _cellColIdx, CType(newValue, Integer))
        ElseIf TypeOf newValue Is DateTime Then
            Dim myDate As DateTime = CType(newValue, DateTime)
            If myDate.Year = 1900 Then
                ' We keep this 1900 OADate trick since the IValue.SetDate of SpreadsheetGear doesn't permits it
                Cell.Value = myDate
            Else
                ' Dates outside 1900 are stored as OLE Automation serial numbers, so the cell's
                ' number format decides how they look. Initialize gives calendar cells a date
                ' format for this reason.
                _cellIvalues.SetNumber(_cellRoxIdx, _cellColIdx, myDate.ToOADate)
            End If
        ElseIf TypeOf newValue Is SpreadsheetGear.ValueError Then
            _cellIvalues.SetError(_cellRoxIdx, _cellColIdx, CType(newValue, ValueError))
        End If
    End Sub

    ' Current worksheet
    Private _ivalues As SpreadsheetGear.Advanced.Cells.IValues
    Private _defRowIdx As Integer
    Private DefRow As IRange
    ''' <summary>
    ''' Writes into column colIdx of the definition row. Unlike the cell overload it also handles
    ''' Boolean and lists, and any other type throws with the calling member's name in the message.
    ''' </summary>
    Private Sub SetControlProperty(functionName As String, colIdx As Integer, newValue As Object)
        If newValue Is Nothing Then
            DefRow.Worksheet.Range(_defRowIdx, colIdx).Value = newValue
        ElseIf TypeOf newValue Is String Then
            _ivalues.SetText(_defRowIdx, colIdx, CType(newValue, String))
        ElseIf TypeOf newValue Is Double Then
            _ivalues.SetNumber(_defRowIdx, colIdx, CType(newValue, Double))
        ElseIf TypeOf newValue Is Integer Then
            _ivalues.SetNumber(_defRowIdx, colIdx, CType(newValue, Integer))
        ElseIf TypeOf newValue Is DateTime Then
            Dim myDate As DateTime = CType(newValue, DateTime)
            If myDate.Year = 1900 Then
                ' We keep this 1900 OADate trick since the IValue.SetDate of SpreadsheetGear doesn't permits it
                DefRow.Worksheet.Range(_defRowIdx, colIdx).Value = myDate
            Else
                _ivalues.SetNumber(_defRowIdx, colIdx, myDate.ToOADate)
            End If
        ElseIf TypeOf newValue Is SpreadsheetGear.ValueError Then
            _ivalues.SetError(_defRowIdx, colIdx, CType(newValue, ValueError))
        ElseIf TypeOf newValue Is Boolean Then
            _ivalues.SetLogical(_defRowIdx, colIdx, CType(newValue, Boolean))
        ElseIf TypeOf newValue Is IList Then
            Dim myList As List(Of Object) = CType(newValue, List(Of Object))
            ' List items are wrapped with a leading and a trailing "|": items "A" and "B" give
            ' "|A|B|". An empty list leaves only the starting "|", and the next check turns that
            ' into an empty string.
            Dim myStr As String = "|"
            For Each item In myList
                myStr &= item & "|"
            Next
            myStr = If(myStr.Length > 1, myStr, String.Empty)
            _ivalues.SetText(_defRowIdx, colIdx, myStr)
        Else
            Throw New NotImplementedException("NotImplemented - SetControlProperty." & functionName & ": " + newValue.GetType.ToString)
        End If
    End Sub

    Private _fieldsDisplay As String

#End Region

#Region " Public Properties "

    Public Comment As String
    Public FontStyle As String
    Private _filterField As String
    ' Return the Datatype of the Parent field (CTYPE type)
    Public ColumnType As PMColumnType
    ''' <summary>
    ''' Number starts as an empty string, not Nothing, so callers can concatenate it safely.
    ''' </summary>
    Public Number As String = ""
    Public IsConfidential As Boolean
    Public IsHyperlink As Boolean
    Public PMColumn As PMColumn
    Public Size As Integer

    ' Contains a label in the following order "number, name, Address"
    Public VirtualParams As String() = New String(2) {}
    'Return True if  a table is selected and IsMultipleList
    Public IsMultipleList As Boolean
    'Return the LastSelectedCode even if an another is choosen
    Public LastSelectedCode As Object

#End Region

#Region " Functions "

    ''' <summary>
    ''' Unless addValue is True, existing selections are replaced. A Nothing or DBNull code adds
    ''' nothing but still refreshes, so AddValue(Nothing, Nothing) empties the control. isVirtual
    ''' marks values the program sets itself (loaded, default or looked-up values); they are
    ''' stored like the others.
    ''' </summary>
    Public Sub AddValue(code As Object, value As Object, Optional addValue As Boolean = False, Optional refreshCellDisplayValue As Boolean = True, Optional isVirtual As Boolean = False)
        ' Passing a list routes to AddValues, which casts both code and value to List(Of Object).
        ' The value list must therefore be a list that is at least as long as the code list.
        If TypeOf code Is IList Then
            AddValues(CType(code, List(Of Object)), CType(value, List(Of Object)))
            Return
        End If

        If Not addValue Then _values.Clear()
        code = If(TypeOf (code) Is DBNull, Nothing, code)
        value = If(TypeOf (value) Is DBNull, Nothing, value)

        If code IsNot Nothing Then
            ' For list controls a known code replaces the given value with its display text from
            ' ListValues, so callers can pass only the code.
            If HasList AndAlso ListValues.ContainsKey(code) Then
                value = ListValues(code)
            ElseIf Me.Type = PMControlType.CALENDAR AndAlso TypeOf value Is Double Then
                value = Date.FromOADate(CDbl(value))
            Else
                ' For numeric columns the value is parsed as Double using the current culture.
                ' Text that does not parse is stored as 0.
                If Me.ColumnType = PMColumnType.type_integer Or Me.ColumnType = PMColumnType.type_float Then
                    Dim valued As Double = 0.0F
                    Double.TryParse(value, valued)
                    value = valued
                End If
            End If
            _values(code) = value
        End If
        ' ValueRead is written before the display cell, so the stored value is already current
        ' when the cell shows the change. Inactive controls update only ValueRead.
        If refreshCellDisplayValue Then

            ' For Manual override ensure that the value that will be saved is first updated in the ValueRead
            SetControlProperty("AddValue", PMCtlDefCol.ValueRead, GetValueRead)

            If Me.IsActive Then SetControlProperty("AddValue", GetCellDisplayValue)
        End If

    End Sub

    ''' <summary>
    ''' Clears the dictionary, then adds each pair. The first pair replaces and later pairs append.
    ''' Only the last call refreshes the sheet, so ValueRead and the cell are written once. An empty
    ''' code list clears both.
    ''' </summary>
    Public Sub AddValues(codes As List(Of Object), values As List(Of Object))
        _values.Clear()
        If codes.Count > 0 Then
            Dim addValue As Boolean = False
            For i As Integer = 0 To codes.Count - 1
                Me.AddValue(codes(i), values(i), addValue, If(i = codes.Count - 1, True, False))
                addValue = True
            Next
        Else
            AddValue(Nothing, Nothing, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Removing a code that is not present changes nothing in the dictionary, but ValueRead and the
    ''' cell are still rewritten.
    ''' </summary>
    Public Sub RemoveValue(code As Object)
        _values.Remove(code)
        SetControlProperty("RemoveValue", PMCtlDefCol.ValueRead, GetValueRead)
        If Me.IsActive Then SetControlProperty("RemoveValue", GetCellDisplayValue)
    End Sub

    ''' <summary>
    ''' Builds the text shown in the control cell. This text is separate from GetValueRead, which
    ''' stores codes rather than display values.
    ''' </summary>
    Private Function GetCellDisplayValue() As Object

        If Me.Type = PMControlType.CHECKBOX Then
            ' A checkbox shows "X" when its first value is true. An empty control gives Nothing,
            ' which CBool treats as False, so the cell shows blank.
            Return If(CBool(Me.Value), "X", "")
        ElseIf Me.Type = PMControlType.CALENDAR Then
            ' On the main project sheet the date 1 January 1900 is shown as an empty cell.
            If Me.IsProjectControl AndAlso IsDate(Me.Value) AndAlso CDate(Me.Value) = New Date(1900, 1, 1) Then
                Return ""
            Else
                Return If(Me.Value, "")
            End If
        ElseIf Me.Type = PMControlType.TREEVIEW Then
            ' A temporary TreeView is built only to reuse LoadTree's grouping, and its nodes are
            ' then rendered as indented text.
            Dim tvw As New TreeView
            Me.LoadTree(tvw)
            Return GetTreeText(tvw)
        Else
            ' A single value is shown as it is. Several values are joined with the cell's
            ' separator after the leading separator is cut off: values "A" and "B" with "|" give
            ' "A|B".
            If Me.Codes.Count < 2 Then
                Return If(Me.Value, "")
            Else
                Dim ret As String = If(Me.Type = PMControlType.TREEVIEW, "All", "")
                For Each v In _values.Values
                    ret &= _valueSep & If(Me.Type = PMControlType.TREEVIEW, "+ ", "") & v
                Next
                Return If(Me.Type = PMControlType.TREEVIEW, ret, If(ret.Length = 0, String.Empty, ret.Substring(_valueSep.Length)))
            End If
        End If
    End Function

    ' Parameter Value to be saved in Usrdata and hidden cells in Filters
    Public ReadOnly Property ParameterValue() As Object
        Get
            ' Checkboxes, calendars and numeric columns give their first value. Every other
            ' control gives its codes joined by "|" with no outer separators, so codes 3 and 7
            ' give "3|7".
            Select Case Me.Type
                Case PMControlType.CHECKBOX, _
                     PMControlType.CALENDAR
                    Return If(Me.Value, "")
            End Select

            Select Case Me.ColumnType
                Case PMColumnType.type_float, PMColumnType.type_integer
                    Return If(Me.Value, "")
            End Select
            Dim result As String = String.Empty
            For Each v In _values.Keys
                result &= "|" & v
            Next
            result = If(result.Length = 0, String.Empty, result.Substring(1))
            ' An empty table-link parameter becomes DBNull instead of empty text, so it can be
            ' stored as a database null.
            Return If(Me.ColumnType = PMColumnType.type_tablelink AndAlso String.IsNullOrEmpty(result), DBNull.Value, result)
        End Get
    End Property

    ' indique la SELECT CLAUSE de la colonne
    Public Property FieldsDisplay As String
        Get
            ' The setter falls back to ColumnName when given empty text, so this never returns
            ' empty after a set.
            Return _fieldsDisplay
        End Get
        Set(value As String)
            _fieldsDisplay = If(String.IsNullOrEmpty(value), Me.ColumnName, value)
        End Set
    End Property

    ' indique la SELECT CLAUSE de la colonne
    Public Property SQLFieldsDisplay As String
        Get
            ' When nothing has been set, the column is qualified with the alias "p".
            ' FilterCondition's subquery uses the same alias through p.id.
            Return If(Me._SQLfieldsDisplay, "p." & Me.ColumnName)
        End Get
        Set(value As String)
            Me._SQLfieldsDisplay = value
        End Set
    End Property
    Private _SQLfieldsDisplay As String

    ''' <summary>
    ''' Reads the operator from the FilterConditions column and defaults to "=" when the cell is
    ''' blank. Multi-select controls always use a set operator: "&lt;&gt;" or "not in" becomes "not
    ''' in", and anything else becomes "in".
    ''' </summary>
    Public ReadOnly Property FilterOperator As String
        Get
            Dim res As String = If(CStr(Me.DefRow(0, PMCtlDefCol.FilterConditions).Value), "=")
            If Me.Type = PMControlType.CHECKEDLISTBOX OrElse Me.Type = PMControlType.MULTIPLELIST Then
                res = res.ToLower()
                If res = "<>" OrElse res = "not in" Then
                    res = "not in"
                Else
                    res = "in"
                End If
            End If
            Return res
        End Get
    End Property

    Public Property FilterField As String
        Get
            Return _filterField
        End Get
        Set(value As String)
            ' A filter control on a table other than the main table gets the field "number" when
            ' none is given. This matches the t.number column used by the multiple-table-link
            ' filter.
            If String.IsNullOrEmpty(value) AndAlso Me.IsFilterControl AndAlso Me.TableName <> PMDesc.MainTableName AndAlso Not String.IsNullOrEmpty(Me.TableName) Then
                Me._filterField = "number"
            Else
                Me._filterField = If(value, "")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both defaults are filled only by SetDefaultValue, and their type depends on the control
    ''' type, such as Boolean, Date, String or List.
    ''' </summary>
    Public ReadOnly Property DefaultCode As Object
        Get
            Return Me._defaultCode
        End Get
    End Property
    Private _defaultCode As Object

    Public ReadOnly Property DefaultValue As Object
        Get
            Return Me._defaultValue
        End Get
    End Property
    Private _defaultValue As Object

    ''' <summary>
    ''' Empty means no codes at all. A single code mapped to Nothing still counts as not empty.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Me._values.Count = 0
        End Get

    End Property
    ' Contains the Virtual Expression to computes values
    Public Property VirtualExpression As String
        Get
            ' Only the "getntuserproperty(" form with at least two comma-separated arguments is
            ' kept, and anything else leaves the expression empty. For example,
            ' "GetNTUserProperty(Mail,User)" is lowercased and yields VirtualParams "mail" and
            ' "user". The final character is dropped as the closing bracket, and spaces after
            ' commas are kept.
            Return _virtualExpression
        End Get
        Set(value As String)
            value = If(value, "").ToLower
            ' reset il ever containes an invalid function
            _virtualExpression = ""
            If value.StartsWith("getntuserproperty(") Then
                Dim start As Integer = "getntuserproperty(".Length
                Dim content As String = value.Substring(start, value.Length - start - 1)
                Dim s() As String = content.Split(CChar(","))
                If s.Length > 1 Then
                    _virtualExpression = value
                    VirtualParams(0) = s(0).ToLower
                    VirtualParams(1) = s(1).ToLower
                End If
            End If
        End Set
    End Property
    Private _virtualExpression As String

    ''' <summary>
    ''' A virtual control is always disabled, because Enabled requires Not IsVirtual.
    ''' </summary>
    Public ReadOnly Property IsVirtual As Boolean
        Get
            Return Not String.IsNullOrEmpty(Me._virtualExpression)
        End Get
    End Property

    ' Contains a List of Groups that has aceess to Pricing
    Public Property NTGroupNames As String()
        Get
            ' Filled by the parameterless SetDefaultValue from a ";"-separated default.
            Return _NTGroupNames
        End Get
        Set(value As String())
            _NTGroupNames = value
        End Set
    End Property
    Private _NTGroupNames As String()

    ''' <summary>
    ''' The stored flag counts only while the current project is loaded but not active. In any other
    ''' case this returns False.
    ''' </summary>
    Public Property IsEnabledForOldVersions As Boolean
        Get
            Return _isEnabledForOldVersions AndAlso _PMapp.PMDescriptor.CurrentProject.IsLoaded AndAlso Not _PMapp.PMDescriptor.CurrentProject.isactive
        End Get
        Set(value As Boolean)
            _isEnabledForOldVersions = value
        End Set
    End Property
    Private _isEnabledForOldVersions As Boolean

#End Region

#Region "Init PMControl"
    ''' <summary>
    ''' Applies cell formatting for active controls, then loads the default into the control. This
    ''' assumes SetDefaultValue has already run, which the constructor does.
    ''' </summary>
    Public Sub Initialize()
        ' Protection de la sheet.
        Dim cellHaveBeenLocked As Boolean = Me.UnProtectContents

        Try
            Dim cell As IRange = Me.Cell
            If Me.IsActive Then
                'Font style 
                If Not String.IsNullOrEmpty(Me.FontStyle) Then
                    ' Style letters can appear anywhere and in any case: "bu" makes the cell bold
                    ' and underlined, and an "S" adds strikethrough.
                    cell.Font.Bold = (Me.FontStyle.ToUpper Like "*B*")
                    cell.Font.Italic = (Me.FontStyle.ToUpper Like "*I*")
                    cell.Font.Underline = If(Me.FontStyle.ToUpper Like "*U*", UnderlineStyle.Single, UnderlineStyle.None)
                    cell.Font.Strikethrough = (Me.FontStyle.ToUpper Like "*S*")
                End If

                ' Hyperlinks are underlined even when the font style leaves out "U", because this
                ' runs after the style letters.
                If Me.IsHyperlink Then
                    cell.Font.Underline = UnderlineStyle.Single
                End If

                If Me.Type = PMControlType.CALENDAR Then
                    ' Only an unformatted calendar cell gets the culture's short date pattern, so
                    ' dates stored as serial numbers display as dates. An explicit format is kept.
                    If cell.NumberFormat = "General" Then
                        cell.NumberFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
                    End If
                End If
            End If
            cell = Nothing
        Finally
            'Protection de la sheet.
            Me.ProtectContents(cellHaveBeenLocked)
        End Try

        ' The default code is used as both code and value. A list default from a checked list box
        ' goes through AddValues, pairing each item with itself. The same default is then saved in
        ' the OldValue column as the starting old code.
        Me.AddValue(Me._defaultCode, Me._defaultCode)
        Me.OldCode = Me._defaultCode
    End Sub

#End Region

#Region " Set/Get values "

    ''' <summary>
    ''' Stores 1, which is written as a number, in the HasBeenSetOnce column of the definition row.
    ''' </summary>
    Public Sub SetHasBeenSetOnce()
        SetControlProperty("SetHasBeenSetOnce", PMCtlDefCol.HasBeenSetOnce, 1)
    End Sub

    ''' <summary>
    ''' The value and code of the first dictionary entry in enumeration order, or Nothing when the
    ''' control is empty.
    ''' </summary>
    Public ReadOnly Property Value() As Object
        Get
            Return Me._values.Values.FirstOrDefault 'Get the first value
        End Get
    End Property

    Public ReadOnly Property Code() As Object
        Get
            Return Me._values.Keys.FirstOrDefault 'Get the first code
        End Get
    End Property

    ''' <summary>
    ''' Gives the value stored in ValueRead. An empty control gives Nothing, which clears the cell.
    ''' Several codes give "|3|7|". A single code gives the value for numeric columns and the code
    ''' for all others.
    ''' </summary>
    Private Function GetValueRead() As Object
        Dim result As Object = Nothing
        If _values.Count > 0 Then
            If _values.Count > 1 Then
                Dim r As String = "|"
                For Each v In Me._values.Keys
                    r &= v & "|"
                Next
                result = If(r.Length > 1, r, String.Empty)
            ElseIf ColumnType = PMColumnType.type_float OrElse ColumnType = PMColumnType.type_integer Then
                result = If(Me.Value, "")
            Else
                result = Code
            End If
        End If
        Return result
    End Function

#End Region

#Region " Set sheet informations "

    ''' <summary>
    ''' Errors are not thrown. They are logged and recorded as a failed validation, and the defaults
    ''' keep whatever was assigned before the failure.
    ''' </summary>
    ''' <summary>
    ''' For NT account controls: a default naming NT groups (separated by ";") gives the groups
    ''' whose members the control accepts, and the control then starts empty.
    ''' </summary>
    Public Sub SetDefaultValue()
        ' A default such as "GroupA;GroupB" becomes two group names. The default is then reset to
        ' Nothing through the two-argument overload.
        If Not String.IsNullOrEmpty(CStr(Me._defaultValue)) Then Me.NTGroupNames = CStr(Me._defaultValue).Split(";"c)
        SetDefaultValue(Nothing, Nothing)
    End Sub

    Public Sub SetDefaultValue(ByVal code As Object, ByVal value As Object)
        Try
            ' Each control type stores its default differently. Failures in the conversion helpers
            ' are caught below, so construction continues.
            Select Case Me.Type
                Case PMControlType.CHECKBOX
                    Me._defaultCode = ProMoPlus.Common.CommonUtility.String2Boolean(code, False)
                    Me._defaultValue = Me._defaultCode
                Case PMControlType.CALENDAR
                    ' A missing calendar code is replaced by 1 before the conversion.
                    Me._defaultCode = LorsaTro.Common.CommonUtility.FromExcelDate(If(code, 1))
                    Me._defaultValue = Me._defaultCode
                Case PMControlType.COMBOLIST
                    ' Combo lists never keep Nothing as a default. Missing parts become empty
                    ' strings.
                    Me._defaultCode = If(code, "")
                    Me._defaultValue = If(value, "")
                Case PMControlType.CHECKEDLISTBOX
                    ' A "|" in the value, not the code, splits it into matching code and value
                    ' lists: "A|B" gives the list A, B for both.
                    If (If(value, "").ToString.Contains("|")) Then
                        Dim all As String() = value.ToString.Split(CChar("|"))
                        Me._defaultCode = New List(Of Object)(all)
                        Me._defaultValue = New List(Of Object)(all)
                    Else
                        Me._defaultCode = code
                        Me._defaultValue = value
                    End If
                Case Else
                    Me._defaultCode = code
                    Me._defaultValue = value
            End Select
        Catch ex As Exception
            ' The error is reported as a validation failure tied to this control's name rather
            ' than thrown. Defaults that were assigned before the failure remain.
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, False, "")
            _PMapp.AddNotPassedValidation(New PMInvalidDefaultValueException(If(code, ""), Me.ControlName))
        End Try
    End Sub

    ' Mandatory cells
    Public Mandatory As Boolean

    Public ReadOnly Property Enabled As Boolean
        Get
            Dim parentCtl As PMControl = ParentControl
            Dim parentEnabled As Boolean = parentCtl Is Nothing OrElse parentCtl.Code IsNot Nothing
            ' Every condition must hold. A blank Enabled column counts as True, a linked parent
            ' control must have a code, and the column must not be computed unless this is a
            ' filter control. PMColumn must therefore be set for controls that are not filters.
            Return Me.IsAccessible AndAlso CBool(If(DefRow(0, PMCtlDefCol.Enabled).Value, True)) AndAlso parentEnabled AndAlso (IsFilterControl OrElse Not PMColumn.IsComputed) AndAlso Not IsVirtual
        End Get
    End Property

    ''' <summary>
    ''' These read the definition row live, so they show whatever AddValue or other code last wrote
    ''' there.
    ''' </summary>
    Public ReadOnly Property ValueRead As Object
        Get
            Return DefRow(0, PMCtlDefCol.ValueRead).Value
        End Get
    End Property

    Public ReadOnly Property OverwriteValue As Object
        Get
            Return DefRow(0, PMCtlDefCol.OverwriteValue).Value
        End Get
    End Property

    ''' <summary>
    ''' OldCode uses the OldValue column: Initialize sets it to the default code, and its value is
    ''' returned as the raw cell content.
    ''' </summary>
    Public Property OldCode As Object
        Get
            Return DefRow(0, PMCtlDefCol.OldValue).Value
        End Get
        Set(value As Object)
            SetControlProperty("OldCode", PMCtlDefCol.OldValue, value)
        End Set
    End Property

    ''' <summary>
    ''' A blank Visible column counts as visible.
    ''' </summary>
    Public ReadOnly Property Visible As Boolean
        Get
            Return CBool(If(DefRow(0, PMCtlDefCol.Visible).Value, True))
        End Get
    End Property

    ''' <summary>
    ''' These three return live views of the internal dictionary. Changes made through
    ''' CodesAndValues skip the ValueRead and cell refresh that AddValue and RemoveValue perform.
    ''' </summary>
    Public ReadOnly Property Values() As Dictionary(Of Object, Object).ValueCollection
        Get
            Return _values.Values
        End Get
    End Property

    Public ReadOnly Property Codes() As Dictionary(Of Object, Object).KeyCollection
        Get
            Return _values.Keys
        End Get
    End Property

    Public ReadOnly Property CodesAndValues() As Dictionary(Of Object, Object)
        Get
            Return _values
        End Get
    End Property

    ''' <summary>
    ''' Searches display values, not codes.
    ''' </summary>
    Public Function ContainsValue(value As Object) As Boolean
        Return _values.ContainsValue(value)
    End Function

    ''' <summary>
    ''' Builds the SQL fragment that follows a column name in a filter, padded with spaces.
    ''' Multi-select controls list every code escaped through SQLString inside parentheses after the
    ''' set operator, and give empty text when nothing is selected.
    ''' </summary>
    Public ReadOnly Property FilterCondition As String
        Get
            Dim op As String = Me.FilterOperator
            Select Case Me.Type
                Case PMControlType.MULTIPLELIST, PMControlType.CHECKEDLISTBOX
                    Dim cond As String = String.Empty
                    For Each v As String In _values.Keys
                        cond &= "," & LorsaTro.Data.DataFunctions.SQLString(v)
                    Next
                    Return If(cond.Length = 0, String.Empty, " " & op & " (" & cond.Substring(1) & ") ")
                Case PMControlType.CALENDAR
                    ' The first value is formatted as an invariant "yyyy-MM-ddTHH:mm:ss" string,
                    ' so the date text does not depend on the user's culture.
                    Return " " & op & " " & LorsaTro.Data.DataFunctions.SQLString(String.Format("{0}", CDate(Me.Value).ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))) & " "
                Case PMControlType.BUILT
                    ' BUILT controls ignore the configured operator and always do a prefix match
                    ' on the code.
                    Return " LIKE " & LorsaTro.Data.DataFunctions.SQLString(CStr(Me.Code) & "%") & " "
                Case PMControlType.TEXTBOX
                    If (Me.ColumnType = PMColumnType.type_float) Then
                        ' Float values are inserted unquoted with the decimal comma turned into a
                        ' point: "12,5" gives " = 12.5 ".
                        Return " " & op & " " & CStr(Me.Value).Replace(",", ".") & " "
                    Else
                        ' The code is lowercased and a leading "@" is removed. For LIKE operators
                        ' the wildcards "*" and "?" become "%" and "_", and a trailing "%" is
                        ' added, so "ab*c" becomes "ab%c%".
                        Dim val As String = CStr(If(Me.Code, "")).ToLower
                        If (val.StartsWith("@")) Then
                            val = val.Substring(1)
                        End If
                        If (op.ToLower Like "*like*") Then
                            val = val.Replace("*", "%").Replace("?", "_") & "%"
                        End If
                        Dim sqlCond As String = " " & op & " " & LorsaTro.Data.DataFunctions.SQLString(val) & " "
                        ' For multiple table links the condition matches the linked row's number
                        ' through list_relations, keyed by this control's ColumnID, for the outer
                        ' row p.
                        If (Me.ColumnType = PMColumnType.type_multipletablelink) Then
                            Return String.Format("EXISTS(SELECT * FROM list_relations r JOIN {0} t ON t.id = r.lid and r.source = {1} WHERE r.pid = p.id AND t.number {2})", Me.TableName, LorsaTro.Data.DataFunctions.SQLString(Me.ColumnID), sqlCond)
                        Else
                            Return sqlCond
                        End If
                    End If
                Case Else
                    Return " " & op & " " & LorsaTro.Data.DataFunctions.SQLString(CStr(Me.Code)) & " "
            End Select
        End Get

    End Property

    ' Sheet Name of PM Input Screen
    Public ReadOnly Property IsProjectControl As Boolean
        Get
            'Return True if sheet is =30 or is =Common data entry 
            Return Me.Parent.Name.ToLower = PMDesc.MainTableName
        End Get
    End Property
    ' Sheet Name of Filter Screen
    Public ReadOnly Property IsFilterControl As Boolean
        Get
            ' The sheet name decides the control's role, and the comparison ignores case.
            Return Me.Parent.Name.ToLower = "filters"
        End Get
    End Property

    ''' <summary>
    ''' These name checks are case-sensitive exact matches. IsBuiltInControl also counts
    ''' BUILT_IN_ID.
    ''' </summary>
    Public ReadOnly Property IsBuiltInGroupControl As Boolean
        Get
            Return Me.ControlName = "BUILT_IN_USERGROUP" OrElse Me.ControlName = "BUILT_IN_FILTERGROUP"
        End Get

    End Property

    Public ReadOnly Property IsBuiltInControl As Boolean
        Get
            Return (Me.ControlName = "BUILT_IN_USERGROUP" OrElse Me.ControlName = "BUILT_IN_FILTERGROUP") OrElse
                Me.ControlName = "BUILT_IN_ID"
        End Get

    End Property
    ''' <summary>
    ''' Confidential controls are accessible only to users who have the Projects permission.
    ''' </summary>
    Public ReadOnly Property IsAccessible As Boolean
        Get
            Return Me.IsConfidential = False OrElse (Me._PMapp.CurrentUser.HasUserPermission(PMUserPermission.Projects))
        End Get
    End Property
    ' Indicate if The field is in Percentage.
    Friend ReadOnly Property IsPercentage As Boolean
        Get
            Return _isPercentage
        End Get
    End Property
    Private _isPercentage As Boolean

#End Region

#Region "Lock/UnLock Sheet"
    ''' <summary>
    ''' Déprotege la sheet et récupère l'état de la protection.
    ''' </summary>
    ''' <returns>True si la sheet était protégée avant d'être déprotégée.</returns>
    ''' <remarks></remarks>
    Private Function UnProtectContents() As Boolean

        ' Returns whether the sheet was protected so ProtectContents can restore exactly that
        ' state. An unprotected sheet is never protected by the pair.
        Dim locked As Boolean = Me.Parent.ProtectContents
        If locked Then Me.Parent.ProtectContents = False

        Return locked

    End Function

    ''' <summary>
    ''' Protege la sheet au besoin.
    ''' </summary>
    ''' <param name="locked">One if the locking should be doen, otherwise false.</param>
    ''' <remarks></remarks>
    Private Sub ProtectContents(ByVal locked As Boolean)

        ' Does nothing when the sheet was not protected before UnProtectContents.
        If locked Then Me.Parent.ProtectContents = True

    End Sub
#End Region

    ' This routine sets the values for the cells containing the controls BackColor, ForeColor, etc. 
    ' Since they were defined in Process designer, there should always be defined values for them
    ' otherwise we use default values which were existing in ProjectManagerPlus.
    Public ReadOnly Property ForeColor As System.Drawing.Color
        Get
            ' Any failure while parsing the configured color falls back to black. BackColor falls
            ' back to white the same way.
            Dim result As System.Drawing.Color
            Try
                result = GetControlColor(PMControl.PMCtlDefCol.ForeColor, "Black")
            Catch
                result = System.Drawing.Color.Black
            End Try
            Return result
        End Get
    End Property

    Public ReadOnly Property BackColor As System.Drawing.Color
        Get
            Dim result As System.Drawing.Color
            Try
                result = GetControlColor(PMControl.PMCtlDefCol.BackColor, "White")
            Catch
                result = System.Drawing.Color.White
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' A blank cell uses the default color name. Spaces are removed, so "RGB 12, 34, 56" becomes
    ''' three parts giving 12, 34, 56. Bad parts throw, and the color properties catch this. Other
    ''' text goes to Color.FromName, where an unknown name gives a color with every ARGB component
    ''' zero instead of an exception.
    ''' </summary>
    Private Function GetControlColor(ByVal colorColIdx As Integer, ByVal defaultColorName As String) As System.Drawing.Color
        Dim clr As String = CStr(If(Me.DefRow(0, colorColIdx).Value, defaultColorName)).Replace(" ", "")
        If clr.ToUpper.StartsWith("RGB") Then
            Dim parts As String() = clr.Substring(3).Split(","c)
            Return System.Drawing.Color.FromArgb(Convert.ToInt32(parts(0)), Convert.ToInt32(parts(1)), Convert.ToInt32(parts(2)))
        Else
            Return System.Drawing.Color.FromName(clr)
        End If
    End Function

    Public LinkedToControl As String

    ''' <summary>
    ''' The linked control is looked up by name on first use and cached. If the lookup gives
    ''' Nothing, it is repeated on the next access.
    ''' </summary>
    Public ReadOnly Property ParentControl As PMControl
        Get
            If Not String.IsNullOrEmpty(LinkedToControl) AndAlso _ParentControl Is Nothing Then
                _ParentControl = PMDesc.GetPMControldByName(LinkedToControl)
            End If
            Return _ParentControl
        End Get
    End Property
    Private _ParentControl As PMControl

    ''' <summary>
    ''' For example, "COMBOLIST_Client (client)".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ControlName & " (" & ColumnName & ")"
    End Function

    ''' <summary>
    ''' Builds the tree in two passes. The first pass places every entry under one of two root
    ''' groups. The second pass moves each entry under the node keyed by its parent id, so parents
    ''' exist whatever the dictionary order is.
    ''' </summary>
    Public Sub LoadTree(tw As TreeView)
        tw.BeginUpdate()
        Dim participatingNode As TreeNode = tw.Nodes.Add("0", "Participating")
        Dim nonParticipatingNode As TreeNode = Nothing
        Dim id As Integer
        Dim parentId As Integer

        ' Each code is split into an id and a parent id. Ids below 1 are skipped, so entry keys
        ' can never collide with the root keys "0" and "-2".
        For Each kv As KeyValuePair(Of Object, Object) In CodesAndValues
            TreeViewUtility.GetTreeIDandParentID(CStr(kv.Key), id, parentId)
            If id < 1 Then Continue For
            ' The parent id decides the group. The "Non participating" root is created only when
            ' an entry needs it.
            If UCC.IsParticipatingBU(parentId) Then
                participatingNode.Nodes.Add(CStr(id), CStr(kv.Value))
            Else
                If nonParticipatingNode Is Nothing Then nonParticipatingNode = tw.Nodes.Add("-2", "Non participating")
                nonParticipatingNode.Nodes.Add(CStr(id), CStr(kv.Value))
            End If
        Next
        ' With only one group in use, the single root gets a general title instead of
        ' "Participating".
        If nonParticipatingNode Is Nothing Then participatingNode.Text = "Legal Entities / Profit Centers"

        For Each kv As KeyValuePair(Of Object, Object) In CodesAndValues
            TreeViewUtility.GetTreeIDandParentID(CStr(kv.Key), id, parentId)
            If id < 1 Then Continue For
            ' The search covers the whole tree. Entries whose parent id is not among the codes
            ' stay under their root group.
            If parentId > 0 Then
                Dim childNodes As TreeNode() = tw.Nodes.Find(CStr(id), True)
                Dim parentNodes As TreeNode() = tw.Nodes.Find(CStr(parentId), True)
                If childNodes.Count() > 0 AndAlso parentNodes.Count() > 0 Then
                    participatingNode.Nodes.Remove(childNodes(0))
                    parentNodes(0).Nodes.Add(childNodes(0))
                End If
            End If
        Next

        tw.ExpandAll()
        ' Node keys are ids, so LastSelectedCode must be an id in text form to be found.
        If Not String.IsNullOrEmpty(CStr(LastSelectedCode)) Then
            Dim selectedNodes As TreeNode() = tw.Nodes.Find(CStr(LastSelectedCode), True)
            If selectedNodes.Count() > 0 Then tw.SelectedNode = selectedNodes(0)
        End If
        tw.EndUpdate()
    End Sub

    ''' <summary>
    ''' Renders the roots depth-first, one line per node, with lines joined by CrLf.
    ''' </summary>
    Private Function GetTreeText(tw As TreeView) As String
        Dim treeText As String = ""
        For Each tn As TreeNode In tw.Nodes
            AddTreeNodeText(tn, treeText)
        Next
        Return treeText
    End Function

    Private Sub AddTreeNodeText(tn As TreeNode, ByRef treeText As String)
        Dim prefix As String = ""
        ' The indent is two spaces per level, plus two more, so a root gets two spaces and a
        ' first-level node gets four.
        For i As Integer = 0 To tn.Level
            prefix &= "  "
        Next
        ' Child nodes get "+-- " when they have children and "--- " otherwise: a first-level leaf
        ' "X" becomes "    --- X".
        If tn.Parent IsNot Nothing Then
            prefix &= If(tn.Nodes.Count > 0, "+", "-")
            prefix &= "-- "
        End If
        If treeText <> "" Then treeText &= vbCrLf
        treeText &= prefix & tn.Text
        For Each child As TreeNode In tn.Nodes
            AddTreeNodeText(child, treeText)
        Next
    End Sub

    ''' <summary>
    ''' Set in the constructor for combo lists and checked list boxes. It makes AddValue look up
    ''' display text in ListValues.
    ''' </summary>
    Public HasList As Boolean
    Public CellAddress As String
    ' Only Cell representing the Control
    Public Cell As IRange
    Public TableAlias As String
    Public ColumnAlias As String
    ' Table Name
    Public TableName As String
    ' Column Name
    Public ColumnName As String
    ''' <summary>
    ''' Parsed from the control name's prefix in the constructor.
    ''' </summary>
    Public Type As PMControlType
#Region " Generated "
    Public Parent As IWorksheet
    Public ControlName As String
    Public TabIndex As Integer
    ''' <summary>
    ''' Maps code text to display text for list controls. AddValue looks codes up here by the code
    ''' object it is given.
    ''' </summary>
    Public ListValues As New Dictionary(Of String, String)
#End Region

#Region " PMApp reference "

    ''' <summary>
    ''' The owning application supplies the current user, the current project and validation
    ''' reporting.
    ''' </summary>
    Private _PMapp As PMApplication

#End Region

End Class
