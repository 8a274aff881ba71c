Imports System.Data.SQLite
Imports Ixdaza.CommonApi
Imports SpreadsheetGear

Namespace QDAPI

    ''' <summary>The formatting of the cells of a field (number format, alignment, colours, font).</summary>
    Public Class WbsFieldDataFormatting
        Public NumberFormat As String = "General"
        Public HorizontalAlign As HAlign = HAlign.General
        Public VerticalAlign As VAlign = VAlign.Top
        Public WrapText As Boolean
        Public ShrinkToFit As Boolean
        Public Orientation As Integer
        Public BackgroundColor As Color = Color.Empty
        Public ForeColor As Color = Color.Empty
        Public PatternColor As Color = Color.Empty
        Public PatternStyle As Pattern = Pattern.None
        Public Font As New Font("Calibri", 11)
        Public UnderlineStyle As UnderlineStyle = UnderlineStyle.None
        Public Superscript As Boolean
        Public Subscript As Boolean

        Public Sub CopyTo(ByVal Destination As WbsFieldDataFormatting)
            For Each f In GetType(WbsFieldDataFormatting).GetFields()
                f.SetValue(Destination, f.GetValue(Me))
            Next
        End Sub
    End Class

    ''' <summary>Where and how a field shows in the expanded WBS sheet.</summary>
    Public Class WbsFieldFormatting
        Public ColumnPosition As Integer = -1
        Public ColumnWidth As Double = 12
        Public Header As String = ""
        Public HiddenByAdmin As Boolean
        Public HiddenByUser As Boolean
        Public DataFormatting As New WbsFieldDataFormatting
        ''' <summary>The formatting of the two header rows of the column.</summary>
        Public Header1Formatting As New WbsFieldDataFormatting
        Public Header2Formatting As New WbsFieldDataFormatting
    End Class

    ''' <summary>A field (column) of the WBS.</summary>
    Public Class WbsField

        Public Enum WbsFieldProperty
            Mnemonic
            FieldName
            SubHeader
            Comment
            DataType
            HasFormula
            Formula
            ConditionalFormula
            IncludeInQtyOfMyEstimate
            IncludeInQtyOfMyProgress
            ShowInTotals
            ProgressField
            ProgressStatement
            VisibleInEstimate
            VisibleInProgress
            DisplayContext
            EditContext
            ImportFormatted
            SubtotalOn
            SubtotalOff
            ShowOnDataRow
            HideOnDataRow
            LinkToCalculationSheet
            LinkToOrderListing
            SubtotalOnCommon
            SubtotalOffCommon
            ImportToFinalBill
            SubtotalOnCalculationSheet
            AllowOnlyNumericValues
            ShowOnDisplaySheet
            LockFieldInSubsheets
            LockFieldInMulticolumnBreakdown
            InputMask
            UseForProgressCalculation
            ShowInSubsheets
            ShowInReports
        End Enum

        Public Property NumericID As Integer
        Public Property Kind As WbsFieldKind = WbsFieldKind.FreeField
        Public Property Mnemonic As String = ""
        ''' <summary>
        ''' The title of the column in the language of the user (or a formula starting with "="); setting
        ''' it writes the text of that language into the multi-language title (FieldNameMultilingual).
        ''' </summary>
        Public Property FieldName As String
            Get
                Return _FieldNameMultilingual.GetText()
            End Get
            Set(value As String)
                _FieldNameMultilingual.SetText(value)
            End Set
        End Property
        ''' <summary>The second row of the title, as FieldName.</summary>
        Public Property SubHeader As String
            Get
                Return _SubHeaderMultilingual.GetText()
            End Get
            Set(value As String)
                _SubHeaderMultilingual.SetText(value)
            End Set
        End Property
        Private ReadOnly _FieldNameMultilingual As New MultilingualText
        Private ReadOnly _SubHeaderMultilingual As New MultilingualText
        Public Property Comment As String = ""
        Public Property DataType As WbsFieldDataType = WbsFieldDataType.Any
        Public Property HasFormula As Boolean
        Public Property Formula As String = ""
        Public Property ConditionalFormula As String = ""
        Public Property ShowInTotals As FieldShowInTotalsKind = FieldShowInTotalsKind.Nothing
        Public Property ProgressField As String = ""
        Public Property ProgressStatement As Integer
        Public Property VisibleInEstimate As Boolean = True
        Public Property VisibleInProgress As Boolean = True
        Public Property DisplayContext As WbsFieldAllowedContext = WbsFieldAllowedContext.Branches Or WbsFieldAllowedContext.Minutes Or WbsFieldAllowedContext.Totals
        Public Property EditContext As WbsFieldAllowedContext = WbsFieldAllowedContext.Branches Or WbsFieldAllowedContext.Minutes
        Public Property ReturnValueToQuantityOfEstimate As Boolean
        Public Property ReturnValueToQuantityOfProgress As Boolean
        Public Property Formatting As New WbsFieldFormatting
        Public Property BreakdownInfo As New WbsFieldBreakdownInfo
        ''' <summary>Native fields are defined by the program: their mnemonic and kind cannot change.</summary>
        Public ReadOnly Property IsNative As Boolean
            Get
                Return Kind = WbsFieldKind.NativeField OrElse Kind = WbsFieldKind.Builtin
            End Get
        End Property

        Public ReadOnly Property EditAllowed As Boolean
            Get
                Return EditContext <> WbsFieldAllowedContext.None AndAlso Not HasFormula
            End Get
        End Property

        ''' <summary>The title in every language (RawString "default{FR}texte{DE}Text").</summary>
        Public ReadOnly Property FieldNameMultilingual As MultilingualText
            Get
                Return _FieldNameMultilingual
            End Get
        End Property

        Public ReadOnly Property SubHeaderMultilingual As MultilingualText
            Get
                Return _SubHeaderMultilingual
            End Get
        End Property

        ''' <summary>A text in several languages kept in one string (see LocaliseUserSettingsAPI).</summary>
        Public Class MultilingualText
            Public Property RawString As String = ""

            ''' <summary>The text in the language of the user (the default text when that language has none).</summary>
            Public Function GetText() As String
                Return LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(RawString, LocaliseUserSettingsAPI.CurrentLanguage, False)
            End Function

            ''' <summary>Writes the text of the language of the user (the default text while there is none).</summary>
            Public Sub SetText(ByVal Text As String)
                RawString = LocaliseUserSettingsAPI.WriteLocalizedStringToMultiLanguage(If(Text, ""), If(RawString, ""), LocaliseUserSettingsAPI.CurrentLanguage, True)
            End Sub
        End Class

        ''' <summary>The name a formula uses for the field: "[Mnemonic]".</summary>
        Public ReadOnly Property GetMnemonicForFormulas As String
            Get
                Return "[" & Mnemonic & "]"
            End Get
        End Property

        ''' <summary>The identifier written in row 7 of the expanded WBS sheet: the mnemonic and the numeric id.</summary>
        Public ReadOnly Property ConstructedID As String
            Get
                Return Mnemonic & "#" & NumericID
            End Get
        End Property

        Public ReadOnly Property PartialColumnIdFromRow7 As String
            Get
                Return Mnemonic
            End Get
        End Property

        Public ReadOnly Property SimpleName As String
            Get
                Dim n As String = FieldName
                Return If(n.StartsWith("="), Mnemonic, n)
            End Get
        End Property

        ''' <summary>The properties of a native field the user may not change.</summary>
        Public Function IsPropertyEditable(ByVal Item As WbsFieldProperty) As Boolean
            If Not IsNative Then Return Not (Kind = WbsFieldKind.BreakdownField AndAlso Item = WbsFieldProperty.DataType)
            Select Case Item
                Case WbsFieldProperty.Mnemonic, WbsFieldProperty.DataType, WbsFieldProperty.HasFormula, WbsFieldProperty.Formula, WbsFieldProperty.ProgressField
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>The properties that do not apply to this kind of field.</summary>
        Public Function IsPropertyDisabled(ByVal Item As WbsFieldProperty) As Boolean
            Select Case Item
                Case WbsFieldProperty.ProgressField, WbsFieldProperty.ProgressStatement
                    Return Kind <> WbsFieldKind.ProgressFieldReference AndAlso Kind <> WbsFieldKind.ProgressField
                Case WbsFieldProperty.Formula, WbsFieldProperty.HasFormula
                    Return Kind = WbsFieldKind.BreakdownField OrElse Kind = WbsFieldKind.ProgressFieldReference
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>True for the master field of a breakdown shown in several columns (one per discrete value).</summary>
        Public Function IsMulticolumnBreakdownMasterField() As Boolean
            Return (Kind = WbsFieldKind.BreakdownField OrElse Kind = WbsFieldKind.BreakdownKind) AndAlso BreakdownInfo.MasterBreakdown IsNot Nothing _
                AndAlso BreakdownInfo.MasterBreakdown.ShowMultipleFields
        End Function

        ''' <summary>Same definition (formatting aside).</summary>
        Public Function FieldDefinitionEquals(ByVal Other As WbsField) As Boolean
            If Other Is Nothing Then Return False
            Return ToStorageString(False) = Other.ToStorageString(False)
        End Function

        Public Function Clone() As WbsField
            Return FromStorageString(ToStorageString(True))
        End Function

        ''' <summary>The field as text (one "Name=Value" line per property), as the estimate keeps it.</summary>
        Public Function ToStorageString(ByVal WithFormatting As Boolean) As String
            Dim sb As New Text.StringBuilder
            For Each p In GetType(WbsField).GetProperties()
                If Not p.CanWrite OrElse p.PropertyType Is GetType(WbsFieldFormatting) OrElse p.PropertyType Is GetType(WbsFieldBreakdownInfo) Then Continue For
                Dim value As Object = If(p.PropertyType.IsEnum, CObj(Convert.ToInt64(p.GetValue(Me))), p.GetValue(Me))
                ' The titles are kept in every language.
                If p.Name = NameOf(FieldName) Then value = FieldNameMultilingual.RawString
                If p.Name = NameOf(SubHeader) Then value = SubHeaderMultilingual.RawString
                sb.Append(p.Name).Append("="c).Append(Comments.Escape(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))).Append(vbLf)
            Next
            sb.Append("Breakdown=").Append(Comments.Escape(BreakdownInfo.ToStorageString())).Append(vbLf)
            If WithFormatting Then
                With Formatting
                    sb.Append("ColumnPosition=").Append(.ColumnPosition).Append(vbLf)
                    sb.Append("ColumnWidth=").Append(.ColumnWidth.ToString(Globalization.CultureInfo.InvariantCulture)).Append(vbLf)
                    sb.Append("Header=").Append(Comments.Escape(.Header)).Append(vbLf)
                    sb.Append("HiddenByAdmin=").Append(.HiddenByAdmin).Append(vbLf)
                    sb.Append("NumberFormat=").Append(Comments.Escape(.DataFormatting.NumberFormat)).Append(vbLf)
                    sb.Append("HorizontalAlign=").Append(CInt(.DataFormatting.HorizontalAlign)).Append(vbLf)
                End With
            End If
            Return sb.ToString()
        End Function

        Public Shared Function FromStorageString(ByVal Text As String) As WbsField
            Dim f As New WbsField
            Dim inv = Globalization.CultureInfo.InvariantCulture
            For Each line In If(Text, "").Split(ControlChars.Lf)
                Dim eq As Integer = line.IndexOf("="c)
                If eq <= 0 Then Continue For
                Dim name As String = line.Substring(0, eq)
                Dim value As String = Comments.Unescape(line.Substring(eq + 1))
                Select Case name
                    Case "Breakdown" : f.BreakdownInfo = WbsFieldBreakdownInfo.FromStorageString(value)
                    Case "FieldName" : f.FieldNameMultilingual.RawString = value
                    Case "SubHeader" : f.SubHeaderMultilingual.RawString = value
                    Case "ColumnPosition" : f.Formatting.ColumnPosition = Integer.Parse(value, inv)
                    Case "ColumnWidth" : f.Formatting.ColumnWidth = Double.Parse(value, inv)
                    Case "Header" : f.Formatting.Header = value
                    Case "HiddenByAdmin" : f.Formatting.HiddenByAdmin = Boolean.Parse(value)
                    Case "NumberFormat" : f.Formatting.DataFormatting.NumberFormat = value
                    Case "HorizontalAlign" : f.Formatting.DataFormatting.HorizontalAlign = CType(Integer.Parse(value, inv), HAlign)
                    Case Else
                        Dim p = GetType(WbsField).GetProperty(name)
                        If p Is Nothing OrElse Not p.CanWrite Then Continue For
                        If p.PropertyType.IsEnum Then
                            p.SetValue(f, [Enum].ToObject(p.PropertyType, Long.Parse(value, inv)))
                        Else
                            p.SetValue(f, Convert.ChangeType(value, p.PropertyType, inv))
                        End If
                End Select
            Next
            Return f
        End Function

    End Class

    ''' <summary>The breakdown of a WBS field by another field (one column per value of that field, or one master column).</summary>
    Public Class WbsFieldBreakdownInfo

        ''' <summary>
        ''' The definition of the breakdown, held by the master field: one column (a field of its
        ''' own, BreakdownByDiscreteValues) per value of the field it is broken down by.
        ''' </summary>
        Public Class BreakdownMaster
            Public BreakdownMainField As String = ""
            Public BreakdownByField As String = ""
            Public ShowMultipleFields As Boolean
            ''' <summary>The fields of the values (in the order of the values).</summary>
            Public ReadOnly BreakdownByDiscreteValues As New List(Of WbsField)
            ''' <summary>The master field.</summary>
            Public Property Owner As WbsField
            ''' <summary>The values read from storage before the master is known.</summary>
            Friend ReadOnly PendingValues As New List(Of String)

            ''' <summary>The field of a value (created when missing).</summary>
            Public Function AddDiscreteValue(ByVal Value As String) As WbsField
                Dim existing = GetDiscreteValue(Value)
                If existing IsNot Nothing Then Return existing
                Dim child As New WbsField With {.Kind = WbsFieldKind.BreakdownField, .DataType = If(Owner Is Nothing, WbsFieldDataType.Any, Owner.DataType)}
                If Owner IsNot Nothing Then
                    child.NumericID = Owner.NumericID * 1000 + BreakdownByDiscreteValues.Count + 1
                    child.Mnemonic = Owner.Mnemonic & "_" & New String(If(Value, "").Select(Function(c) If(Char.IsLetterOrDigit(c), c, "_"c)).ToArray())
                    child.FieldNameMultilingual.RawString = Owner.FieldNameMultilingual.RawString
                    child.Formatting.ColumnWidth = Owner.Formatting.ColumnWidth
                    child.Formatting.ColumnPosition = Owner.Formatting.ColumnPosition + BreakdownByDiscreteValues.Count
                    child.ShowInTotals = Owner.ShowInTotals
                End If
                child.SubHeader = Value
                child.BreakdownInfo.Kind = WbsBreakdownFieldKind.DiscreteValueColumn
                child.BreakdownInfo.DiscreteValue.Value = If(Value, "")
                child.BreakdownInfo.MasterField = Owner
                BreakdownByDiscreteValues.Add(child)
                Return child
            End Function

            Public Sub RemoveDiscreteValue(ByVal Value As String)
                BreakdownByDiscreteValues.RemoveAll(Function(f) f.BreakdownInfo.DiscreteValue.Value = Value)
            End Sub

            ''' <summary>The field of a value (Nothing when the breakdown has no such value).</summary>
            Public Function GetDiscreteValue(ByVal Value As String) As WbsField
                Return BreakdownByDiscreteValues.FirstOrDefault(Function(f) f.BreakdownInfo.DiscreteValue.Value = Value)
            End Function

            Public Function GetDiscreteValues() As List(Of String)
                Return BreakdownByDiscreteValues.Select(Function(f) f.BreakdownInfo.DiscreteValue.Value).Concat(PendingValues).ToList()
            End Function

            Public Function GetDiscreteValuesAsString() As String
                Return String.Join(";", GetDiscreteValues())
            End Function

            ''' <summary>Makes the fields of the values once the master is known.</summary>
            Friend Sub Attach(master As WbsField)
                Owner = master
                Dim values = PendingValues.ToList()
                PendingValues.Clear()
                For Each v In values
                    AddDiscreteValue(v)
                Next
            End Sub
        End Class

        ''' <summary>The value a column of a multi-column breakdown stands for.</summary>
        Public Class DiscreteValueInfo
            Public Value As String = ""
        End Class

        Public Property Kind As WbsBreakdownFieldKind = WbsBreakdownFieldKind.MasterBreakdownField
        Public Property MasterBreakdown As BreakdownMaster
        Public Property DiscreteValue As New DiscreteValueInfo
        Public Property UseUnit As Boolean
        Public Property ShowTotals As Boolean = True
        ''' <summary>The master field of a column of a multi-column breakdown (the field itself for the master).</summary>
        Public Property MasterField As WbsField

        Public Function GetMasterField() As WbsField
            Return MasterField
        End Function

        Friend Function ToStorageString() As String
            Dim parts As New List(Of String) From {CInt(Kind).ToString(), If(UseUnit, "1", "0"), If(ShowTotals, "1", "0"), DiscreteValue.Value}
            If MasterBreakdown IsNot Nothing Then
                parts.AddRange({MasterBreakdown.BreakdownMainField, MasterBreakdown.BreakdownByField, If(MasterBreakdown.ShowMultipleFields, "1", "0"), MasterBreakdown.GetDiscreteValuesAsString()})
            End If
            Return String.Join(ChrW(2), parts)
        End Function

        Friend Shared Function FromStorageString(text As String) As WbsFieldBreakdownInfo
            Dim b As New WbsFieldBreakdownInfo
            Dim parts = If(text, "").Split(ChrW(2))
            If parts.Length >= 4 Then
                b.Kind = CType(Integer.Parse(parts(0)), WbsBreakdownFieldKind)
                b.UseUnit = parts(1) = "1"
                b.ShowTotals = parts(2) = "1"
                b.DiscreteValue.Value = parts(3)
            End If
            If parts.Length >= 8 Then
                b.MasterBreakdown = New BreakdownMaster With {.BreakdownMainField = parts(4), .BreakdownByField = parts(5), .ShowMultipleFields = parts(6) = "1"}
                If parts(7) <> "" Then b.MasterBreakdown.PendingValues.AddRange(parts(7).Split(";"c))
            End If
            Return b
        End Function

    End Class

    ''' <summary>
    ''' The WBS fields of an estimate, kept in its table WbsFields (one row per field, with its
    ''' definition as text). Native fields have numeric ids below 1000, user fields from 1000.
    ''' </summary>
        ''' <summary>
        ''' What changed in the fields of the WBS (EstimateChanged with EstimateInfo): the fields deleted
        ''' (numeric ids), updated (new and former definitions) and added; UnspecifiedChange when the
        ''' fields changed as a whole (they must be read again).
        ''' </summary>
    Public Class WbsFieldChangedEventArgs
        Inherits Estimate.EstimateChangedEventArgs

        ''' <summary>A field as it was and as it is now.</summary>
        Public Class UpdatedFieldInfo
            Public Property NewFieldDefinition As WbsField
            Public Property OldFieldDefinition As WbsField
        End Class

        Public Property UnspecifiedChange As Boolean
        Public Property DeletedFields As New List(Of Integer)
        Public Property UpdatedFields As New List(Of UpdatedFieldInfo)
        Public Property AddedFields As New List(Of WbsField)

        Public Sub New()
            MyBase.New(Estimate.WhatIsChanged.EstimateInfo)
        End Sub
    End Class

    Public Class WbsFieldsRepository

        Public Enum WbsFieldUpdateMode
            Normal
            AllowJustCosmeticChanges
            ConfirmStructuralChange
            Formatting
            UpdateField
            UpdateFormatting
            UpdateExistingField
        End Enum

        Public Const FirstUserFieldID As Integer = 1000

        Private ReadOnly _Estimate As Estimate
        Private _Fields As Dictionary(Of Integer, WbsField)

        ''' <summary>The estimate the fields belong to.</summary>
        Friend ReadOnly Property OwnerEstimate As Estimate
            Get
                Return _Estimate
            End Get
        End Property

        Public ReadOnly Property Validator As WbsFieldValidator
        ''' <summary>True until the fields were read from the estimate.</summary>
        Public ReadOnly Property IsInitializationPending As Boolean
            Get
                Return _Fields Is Nothing
            End Get
        End Property

        Public Sub New(ByVal Estimate As Estimate)
            _Estimate = Estimate
            Validator = New WbsFieldValidator(Me)
        End Sub

        Private Function Command(sql As String) As SQLiteCommand
            Return New SQLiteCommand(sql, _Estimate.EstimateConnection)
        End Function

        Private Sub EnsureTable()
            Using cmd = Command("CREATE TABLE IF NOT EXISTS WbsFields (NumericID INTEGER PRIMARY KEY, Mnemonic TEXT NOT NULL DEFAULT '', Definition TEXT NOT NULL DEFAULT '')")
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>Reads the fields from the estimate (a new estimate gets the native fields).</summary>
        Public Sub Reload()
            EnsureTable()
            Dim fields As New Dictionary(Of Integer, WbsField)
            Using cmd = Command("SELECT NumericID, Definition FROM WbsFields ORDER BY NumericID")
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim f = WbsField.FromStorageString(CStr(r("Definition")))
                        f.NumericID = CInt(r("NumericID"))
                        fields(f.NumericID) = f
                    End While
                End Using
            End Using
            If fields.Count = 0 Then
                For Each f In GetDefaultFields()
                    fields(f.NumericID) = f
                    Store(f)
                Next
            End If
            _Fields = fields
            LinkBreakdownMasters()
        End Sub

        Private Sub LinkBreakdownMasters()
            For Each f In _Fields.Values
                If f.BreakdownInfo.MasterBreakdown IsNot Nothing Then
                    f.BreakdownInfo.MasterField = f
                    f.BreakdownInfo.MasterBreakdown.Attach(f)
                End If
            Next
        End Sub

        Private ReadOnly Property Fields As Dictionary(Of Integer, WbsField)
            Get
                If _Fields Is Nothing Then Reload()
                Return _Fields
            End Get
        End Property

        Private Sub Store(f As WbsField)
            Using cmd = Command("INSERT OR REPLACE INTO WbsFields (NumericID, Mnemonic, Definition) VALUES (@id, @mnemonic, @definition)")
                cmd.Parameters.AddWithValue("@id", f.NumericID)
                cmd.Parameters.AddWithValue("@mnemonic", f.Mnemonic)
                cmd.Parameters.AddWithValue("@definition", f.ToStorageString(True))
                cmd.ExecuteNonQuery()
            End Using
            _Estimate.MustBeSaved = True
        End Sub

        ''' <summary>The native fields of the WBS, in the columns of the expanded sheet from 26 on.</summary>
        Public Function GetDefaultFields() As List(Of WbsField)
            Dim n As Integer = -1
            Dim make = Function(mnemonic As String, title As String, type As WbsFieldDataType, editable As Boolean)
                           n += 1
                           Return New WbsField With {.NumericID = n, .Kind = WbsFieldKind.NativeField, .Mnemonic = mnemonic, .FieldName = title, .DataType = type,
                                                     .EditContext = If(editable, WbsFieldAllowedContext.Branches Or WbsFieldAllowedContext.Minutes, WbsFieldAllowedContext.None),
                                                     .Formatting = New WbsFieldFormatting With {.ColumnPosition = 26 + n}}
                       End Function
            Return New List(Of WbsField) From {
                make("WBS_Item", "Item", WbsFieldDataType.Text, True),
                make("WBS_Description", "Description", WbsFieldDataType.Text, True),
                make("WBS_Unit", "Unit", WbsFieldDataType.Text, True),
                make("WBS_Quantity", "Quantity", WbsFieldDataType.Numeric, True),
                make("WBS_CostPerUnit", "Cost per unit", WbsFieldDataType.Numeric, False),
                make("WBS_CostTotal", "Total cost", WbsFieldDataType.Numeric, False),
                make("WBS_Incidence", "Incidence", WbsFieldDataType.Numeric, False),
                make("WBS_SellingPriceBeforeCoeffPerUnit", "Selling price per unit", WbsFieldDataType.Numeric, False),
                make("WBS_SellingPriceBeforeCoeffTotal", "Total selling price", WbsFieldDataType.Numeric, False)}
        End Function

        Public Function GetAllFields() As IEnumerable(Of WbsField)
            Return Fields.Values.OrderBy(Function(f) f.Formatting.ColumnPosition).ThenBy(Function(f) f.NumericID).ToList()
        End Function

        ''' <summary>The fields the user may see (all but the reserved virtual ones).</summary>
        Public Function GetFields() As IEnumerable(Of WbsField)
            Return GetAllFields()
        End Function

        ''' <summary>Fields the program computes and never shows as columns.</summary>
        Public ReadOnly Property ReservedVirtualFields As IEnumerable(Of WbsField)
            Get
                Return New List(Of WbsField)
            End Get
        End Property

        Public Function GetField(ByVal FieldNumericID As Integer) As WbsField
            Dim f As WbsField = Nothing
            Fields.TryGetValue(FieldNumericID, f)
            Return f
        End Function

        Public Function GetFieldByMnemonic(ByVal Mnemonic As String) As WbsField
            Return Fields.Values.FirstOrDefault(Function(f) f.Mnemonic.Equals(Mnemonic, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' The kind of field an identifier names: a field of the estimate (by its mnemonic or its
        ''' constructed id "mnemonic#number") keeps its kind; otherwise "WBS_..." names a native field,
        ''' anything else a free field.
        ''' </summary>
        Public Function GetFieldKindByConstructedID(ByVal ColumnID As String) As WbsFieldKind
            Dim mnemonic As String = If(ColumnID, "")
            If mnemonic.Contains("#") Then mnemonic = mnemonic.Substring(0, mnemonic.IndexOf("#"c))
            Dim existing = GetFieldByMnemonic(mnemonic)
            If existing IsNot Nothing Then Return existing.Kind
            If mnemonic.StartsWith("WBS_", StringComparison.OrdinalIgnoreCase) Then Return WbsFieldKind.NativeField
            Return WbsFieldKind.FreeField
        End Function

        ''' <summary>A new field of a kind (not added yet), with the next free numeric id.</summary>
        Public Function CreateFieldInstance(ByVal FieldKind As WbsFieldKind, ByVal Mnemonic As String) As WbsField
            Dim id As Integer = Math.Max(FirstUserFieldID, If(Fields.Count = 0, 0, Fields.Keys.Max() + 1))
            Dim f As New WbsField With {.NumericID = id, .Kind = FieldKind, .Mnemonic = Mnemonic, .FieldName = Mnemonic}
            If FieldKind = WbsFieldKind.BreakdownField OrElse FieldKind = WbsFieldKind.BreakdownKind Then
                f.BreakdownInfo.MasterBreakdown = New WbsFieldBreakdownInfo.BreakdownMaster With {.Owner = f}
                f.BreakdownInfo.MasterField = f
            End If
            SetFieldDefaultAllowedContexts(f)
            Return f
        End Function

        Public Sub AddField(ByVal Field As WbsField, Optional ByVal User As String = "")
            If Fields.ContainsKey(Field.NumericID) Then Throw New QDAPIException(30217, "A WBS field already has the id " & Field.NumericID)
            Fields(Field.NumericID) = Field
            Store(Field)
            _Estimate.RaiseEstimateChanged(New WbsFieldChangedEventArgs With {.AddedFields = New List(Of WbsField) From {Field}})
        End Sub

        ''' <summary>Writes a changed field (with Formatting modes only its formatting counts).</summary>
        Public Sub UpdateField(ByVal Field As WbsField, Optional ByVal User As String = "", Optional ByVal Mode As WbsFieldUpdateMode = WbsFieldUpdateMode.Normal)
            Dim existing = GetField(Field.NumericID)
            If existing Is Nothing Then Throw New QDAPIException(30217, "No WBS field has the id " & Field.NumericID)
            If Mode = WbsFieldUpdateMode.AllowJustCosmeticChanges AndAlso Not existing.FieldDefinitionEquals(Field) AndAlso existing.IsNative Then
                Throw New QDAPIException(30217, "Only the formatting of the native field " & Field.Mnemonic & " may change.")
            End If
            ' The definition as stored before (the caller may have changed the very object it got).
            Dim former As WbsField = StoredDefinition(Field.NumericID)
            Fields(Field.NumericID) = Field
            Store(Field)
            _Estimate.RaiseEstimateChanged(New WbsFieldChangedEventArgs With {
                .UpdatedFields = New List(Of WbsFieldChangedEventArgs.UpdatedFieldInfo) From {New WbsFieldChangedEventArgs.UpdatedFieldInfo With {.NewFieldDefinition = Field, .OldFieldDefinition = If(former, existing)}}})
        End Sub

        ''' <summary>A field as the estimate keeps it (Nothing when it is not stored).</summary>
        Private Function StoredDefinition(ByVal FieldNumericID As Integer) As WbsField
            Using cmd = Command("SELECT Definition FROM WbsFields WHERE NumericID = @id")
                cmd.Parameters.AddWithValue("@id", FieldNumericID)
                Dim v = cmd.ExecuteScalar()
                If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
                Return WbsField.FromStorageString(CStr(v))
            End Using
        End Function

        Public Sub UpdateField(ByVal Field As WbsField, ByVal Mode As WbsFieldUpdateMode)
            UpdateField(Field, "", Mode)
        End Sub

        Public Sub DeleteField(ByVal FieldNumericID As Integer, Optional ByVal User As String = "")
            Dim f = GetField(FieldNumericID)
            If f Is Nothing Then Return
            If f.IsNative Then Throw New QDAPIException(30217, "The native field " & f.Mnemonic & " cannot be deleted.")
            Fields.Remove(FieldNumericID)
            Using cmd = Command("DELETE FROM WbsFields WHERE NumericID = @id")
                cmd.Parameters.AddWithValue("@id", FieldNumericID)
                cmd.ExecuteNonQuery()
            End Using
            _Estimate.RaiseEstimateChanged(New WbsFieldChangedEventArgs With {.DeletedFields = New List(Of Integer) From {FieldNumericID}})
        End Sub

        ''' <summary>Every field the admin may manage (all fields; native fields too).</summary>
        Public Function IsFieldAvailableToAdmin(ByVal Field As WbsField) As Boolean
            Return Field IsNot Nothing
        End Function

        Public Function IsColumnVisible(ByVal Field As WbsField) As Boolean
            If Field.Formatting.HiddenByAdmin OrElse Field.Formatting.HiddenByUser Then Return False
            Return If(_Estimate.ProgressStatement > 0, Field.VisibleInProgress, Field.VisibleInEstimate)
        End Function

        ''' <summary>The rights of the profile of the estimate on the column of a field.</summary>
        Public Function GetColumnProfileInExpandedWbs(ByVal Field As WbsField) As UserProfile.Profile
            If _Estimate.UserProfile Is Nothing Then Return UserProfile.Profile.Granted(New UserProfile.Profile With {.TabID = "B", .ColumnID1 = Field.Mnemonic})
            Return _Estimate.UserProfile.GetColumnProfile("B", Field.Mnemonic, "", "")
        End Function

        ''' <summary>The contexts a new field shows and is edited in, by its kind.</summary>
        Public Sub SetFieldDefaultAllowedContexts(ByVal Field As WbsField)
            Select Case Field.Kind
                Case WbsFieldKind.ProgressFieldReference, WbsFieldKind.DistributionField
                    Field.EditContext = WbsFieldAllowedContext.None
                    Field.DisplayContext = WbsFieldAllowedContext.Branches Or WbsFieldAllowedContext.Minutes Or WbsFieldAllowedContext.Totals
                Case Else
                    Field.EditContext = WbsFieldAllowedContext.Branches Or WbsFieldAllowedContext.Minutes
                    Field.DisplayContext = WbsFieldAllowedContext.Branches Or WbsFieldAllowedContext.Minutes Or WbsFieldAllowedContext.Totals
            End Select
        End Sub

        ''' <summary>Gives a field a title and sub header that no other field has (its mnemonic).</summary>
        Public Sub SetFieldDefaultNameAndSubheader(ByVal Field As WbsField, ByVal OtherFields As IEnumerable(Of WbsField), ByVal MultiLanguage As Boolean)
            If Field.FieldName = "" OrElse OtherFields.Any(Function(o) o IsNot Field AndAlso o.FieldName = Field.FieldName) Then Field.FieldName = Field.Mnemonic
            If MultiLanguage Then Field.FieldNameMultilingual.RawString = LocaliseUserSettingsAPI.WriteLocalizedStringToMultiLanguage(Field.FieldName, "", "")
        End Sub

        ''' <summary>The field a progress field refers to.</summary>
        Public Function GetReferencedFieldOfProgressField(ByVal Field As WbsField, Optional ByVal Among As IEnumerable(Of WbsField) = Nothing) As WbsField
            If Field Is Nothing OrElse Field.ProgressField = "" Then Return Nothing
            Dim candidates = If(Among, Fields.Values)
            Return candidates.FirstOrDefault(Function(f) f.Mnemonic.Equals(Field.ProgressField, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Renumbers the column positions (those of the expanded sheet, from 26 on) in the order of the fields (a width below 0 keeps the widths).</summary>
        Public Sub AdaptFieldsPositions(ByVal DefaultWidth As Integer)
            Dim position As Integer = 26
            For Each f In GetAllFields()
                f.Formatting.ColumnPosition = position
                If DefaultWidth > 0 Then f.Formatting.ColumnWidth = DefaultWidth
                If f.BreakdownInfo.MasterBreakdown IsNot Nothing Then
                    Dim i As Integer = 0
                    For Each child In f.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues
                        child.Formatting.ColumnPosition = position + i
                        i += 1
                    Next
                End If
                position += If(f.IsMulticolumnBreakdownMasterField(), Math.Max(1, f.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.Count), 1)
                Store(f)
            Next
        End Sub

        ''' <summary>Replaces old mnemonics by new ones in the formulas of every field; True when a formula changed.</summary>
        Public Function UpdateWithChangedMnemonics(ByVal ChangedMnemonics As Dictionary(Of String, String), ByVal User As String, ByVal Silent As Boolean) As Boolean
            Dim changed As Boolean = False
            For Each f In Fields.Values
                Dim formula As String = f.Formula
                Dim conditional As String = f.ConditionalFormula
                For Each kvp In ChangedMnemonics
                    formula = CommonFunctions.ReplaceString(formula, "[" & kvp.Key & "]", "[" & kvp.Value & "]", StringComparison.OrdinalIgnoreCase)
                    conditional = CommonFunctions.ReplaceString(conditional, "[" & kvp.Key & "]", "[" & kvp.Value & "]", StringComparison.OrdinalIgnoreCase)
                    If f.ProgressField.Equals(kvp.Key, StringComparison.OrdinalIgnoreCase) Then f.ProgressField = kvp.Value : changed = True
                Next
                If formula <> f.Formula OrElse conditional <> f.ConditionalFormula Then
                    f.Formula = formula
                    f.ConditionalFormula = conditional
                    changed = True
                End If
                If changed Then Store(f)
            Next
            Return changed
        End Function

        ''' <summary>Asks the window of the estimate to repaint the WBS with the changed fields.</summary>
        Public Sub RepaintWbsWithChanges()
            If _Estimate._InterfaceFrmEstimate IsNot Nothing Then _Estimate._InterfaceFrmEstimate.RepaintCurrentView(False, False, True)
        End Sub

        ''' <summary>What RepairIncorrectlyImportedFields found on a field: repaired, or to be mended by the user (RepairText tells what).</summary>
        Public Class RepairedField
            Public Property FieldNumericID As Integer
            Public Property IsRepaired As Boolean
            Public Property RepairText As String = ""
        End Class

        ''' <summary>
        ''' Checks the fields read from the estimate as an import of an older file may have left them: a
        ''' mnemonic another field already has is given a unique one (repaired and stored); a progress field
        ''' pointing at no field and a breakdown of a field the minutes no longer have cannot be mended here
        ''' (reported for the field manager). Returns one entry per field found.
        ''' </summary>
        Public Function RepairIncorrectlyImportedFields() As List(Of RepairedField)
            Dim result As New List(Of RepairedField)
            Dim all = GetAllFields().ToList()
            Dim minuteFields = _Estimate.GetColumnDefinitionMap()
            Dim seen As New HashSet(Of String)(all.Where(Function(f) f.IsNative).Select(Function(f) f.Mnemonic), StringComparer.OrdinalIgnoreCase)
            For Each f In all.Where(Function(x) Not x.IsNative)
                If Not seen.Add(f.Mnemonic) Then
                    Dim old As String = f.Mnemonic
                    f.Mnemonic = Validator.GenerateUniqueMnemonic(f, all)
                    seen.Add(f.Mnemonic)
                    UpdateField(f)
                    result.Add(New RepairedField With {.FieldNumericID = f.NumericID, .IsRepaired = True,
                                                       .RepairText = String.Format("The mnemonic {0} was used twice: the field {1} is now {2}.", old, f.NumericID, f.Mnemonic)})
                    Continue For
                End If
                If (f.Kind = WbsFieldKind.ProgressFieldReference) AndAlso f.ProgressField <> "" AndAlso
                   Not all.Any(Function(o) o.Mnemonic.Equals(f.ProgressField, StringComparison.OrdinalIgnoreCase)) Then
                    result.Add(New RepairedField With {.FieldNumericID = f.NumericID,
                                                       .RepairText = String.Format("The progress field {0} refers to {1}, which no WBS field is.", f.Mnemonic, f.ProgressField)})
                    Continue For
                End If
                Dim main As String = If(f.BreakdownInfo?.MasterBreakdown?.BreakdownMainField, "")
                If main <> "" AndAlso Not minuteFields.ContainsKey(main) AndAlso Not main.Equals(ColumnId.GroupSellingTotalPrice, StringComparison.OrdinalIgnoreCase) Then
                    result.Add(New RepairedField With {.FieldNumericID = f.NumericID,
                                                       .RepairText = String.Format("The field {0} breaks down {1}, which the minutes no longer have.", f.Mnemonic, main)})
                End If
            Next
            Return result
        End Function

        ''' <summary>Copies the user fields of another estimate's repository (fields of the same mnemonic are replaced).</summary>
        Public Sub ImportWbsFieldsFromRepository(ByVal Source As WbsFieldsRepository)
            For Each f In Source.GetAllFields().Where(Function(x) Not x.IsNative)
                Dim copy = f.Clone()
                Dim existing = GetFieldByMnemonic(copy.Mnemonic)
                copy.NumericID = If(existing IsNot Nothing, existing.NumericID, CreateFieldInstance(copy.Kind, copy.Mnemonic).NumericID)
                Fields(copy.NumericID) = copy
                Store(copy)
            Next
            LinkBreakdownMasters()
            _Estimate.RaiseEstimateChanged(New WbsFieldChangedEventArgs With {.UnspecifiedChange = True})
        End Sub

        ''' <summary>A title or sub header: a formula ("=...") is computed in the WBS workbook, a text is given in the language of the user.</summary>
        Public Function EvaluateLocalizedFormula(ByVal Text As String) As String
            If String.IsNullOrEmpty(Text) Then Return ""
            If Not Text.TrimStart().StartsWith("=") Then Return LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(Text, LocaliseUserSettingsAPI.CurrentLanguage)
            Try
                Dim ws = _Estimate.GetWBSWorkbook().Worksheets(0)
                Return Convert.ToString(ws.EvaluateValue(Text.TrimStart()), Globalization.CultureInfo.CurrentCulture)
            Catch ex As Exception
                Return Text
            End Try
        End Function

        ''' <summary>Gives the headers of the WBS sheets the titles of the fields in the language of the user.</summary>
        Public Sub LocalizeWorkbookForWbs(ByVal Workbook As IWorkbook)
            Dim ws = Workbook.Worksheets(0)
            For Each f In GetAllFields()
                If f.Formatting.ColumnPosition >= 0 Then ws.Cells(0, f.Formatting.ColumnPosition).Value = EvaluateLocalizedFormula(f.FieldName)
            Next
        End Sub

#Region "Expanded WBS sheet"

        ' The expanded WBS sheet keeps, for each column, the kind (row 0), the numeric id (row 1), the
        ' mnemonic (row 7), the title (row 10) and the sub header (row 11); row 2 marks a column with a
        ' formula ("x"). Custom data of a column are kept in a name of the sheet: section_column.

        Public Shared Sub SetExpandedWbsSheetCustomData(ByVal Worksheet As IWorksheet, ByVal ColumnIndex As Integer, ByVal Section As String, ByVal ConditionalFormat As String)
            Dim name As String = Section & "_" & ColumnIndex
            If Worksheet.Names(name) IsNot Nothing Then Worksheet.Names(name).Delete()
            If Not String.IsNullOrEmpty(ConditionalFormat) Then Worksheet.Names.Add(name, "=""" & ConditionalFormat.Replace("""", """""") & """")
        End Sub

        ''' <summary>The number of columns a breakdown field takes from a column: the columns that follow with the same numeric id.</summary>
        Public Shared Function GetBreakdownFieldSubColumnsCount(ByVal ExpandedWorksheet As IWorksheet, ByVal Column As Integer) As Integer
            Dim id As String = ExpandedWorksheet.Cells(1, Column).Text
            If id = "" Then Return 1
            Dim n As Integer = 1
            While Column + n < 256 AndAlso ExpandedWorksheet.Cells(1, Column + n).Text = id
                n += 1
            End While
            Return n
        End Function

        ''' <summary>Reads the formatting of a field from its column of the expanded WBS sheet.</summary>
        Public Shared Sub ReadWbsFieldFormattingFromExpandedWorksheet(ByVal ExpandedWorksheet As IWorksheet, ByVal Column As Integer, ByVal Field As WbsField)
            Dim cell = ExpandedWorksheet.Cells(12, Column)
            With Field.Formatting
                .ColumnPosition = Column
                .ColumnWidth = ExpandedWorksheet.Cells(0, Column).ColumnWidth
                .HiddenByUser = ExpandedWorksheet.Cells(0, Column).EntireColumn.Hidden
                .DataFormatting.NumberFormat = cell.NumberFormat
                .DataFormatting.HorizontalAlign = cell.HorizontalAlignment
                .DataFormatting.VerticalAlign = cell.VerticalAlignment
                .DataFormatting.WrapText = cell.WrapText
            End With
        End Sub

        ''' <summary>The kind written in row 0 of the expanded sheet for a field.</summary>
        Public Shared Function GetFieldAlternateKind(ByVal Field As WbsField) As String
            Select Case Field.Kind
                Case WbsFieldKind.NativeField, WbsFieldKind.Builtin : Return "Condensed"
                Case WbsFieldKind.BreakdownField, WbsFieldKind.BreakdownKind : Return "Breakdown"
                Case WbsFieldKind.ProgressFieldReference, WbsFieldKind.ProgressField : Return "Progress"
                Case Else : Return "User"
            End Select
        End Function

        ''' <summary>
        ''' A formula written with cell references of the expanded sheet ("=D13*2"), with the field
        ''' mnemonics instead ("=[WBS_Quantity]*2"). DataRow is the row the references point at.
        ''' </summary>
        Public Shared Function ConvertExcelFormulaToFieldFormula(ByVal Formula As String, ByVal Culture As Globalization.CultureInfo, ByVal DataRow As Integer, ByVal AllFields As IEnumerable(Of WbsField)) As String
            If String.IsNullOrEmpty(Formula) Then Return Formula
            Dim byColumn = AllFields.Where(Function(f) f.Formatting.ColumnPosition >= 0).GroupBy(Function(f) f.Formatting.ColumnPosition).ToDictionary(Function(g) g.Key, Function(g) g.First())
            Return Text.RegularExpressions.Regex.Replace(Formula, "\$?([A-Z]{1,3})\$?" & (DataRow + 1) & "\b",
                Function(m)
                    Dim col = Common.GetColumnAsNumber(m.Groups(1).Value)
                    Return If(byColumn.ContainsKey(col), "[" & byColumn(col).Mnemonic & "]", m.Value)
                End Function)
        End Function

#End Region

    End Class

    ''' <summary>Checks WBS fields before they are stored.</summary>
    Public Class WbsFieldValidator

        Public Const MaximumNumberOfFields As Integer = 230

        Public Class ValidationResult
            Public ReadOnly Property Errors As New List(Of WbsFieldValidationError)
            Public ReadOnly Property IsValid As Boolean
                Get
                    Return Errors.Count = 0
                End Get
            End Property
        End Class

        Private ReadOnly _Repository As WbsFieldsRepository

        Public Sub New(ByVal Repository As WbsFieldsRepository)
            _Repository = Repository
        End Sub

        ''' <summary>Checks a field: its mnemonic, and its breakdown.</summary>
        Public Function Validate(ByVal Field As WbsField, ByVal AllFields As IEnumerable(Of WbsField)) As ValidationResult
            Dim result As New ValidationResult
            Dim add = Sub(kind As WbsFieldValidationErrorKind, text As String) result.Errors.Add(New WbsFieldValidationError(text, kind, Field.NumericID, Field.Mnemonic))
            If String.IsNullOrEmpty(Field.Mnemonic) Then
                add(WbsFieldValidationErrorKind.MnemonicIsEmpty, "The mnemonic is empty.")
            Else
                Select Case Common.IsAlphanumeric(Field.Mnemonic)
                    Case 1 : add(WbsFieldValidationErrorKind.MnemonicIsNotAplhanumeric, "The mnemonic may hold letters, digits and underscores only.")
                    Case 2 : add(WbsFieldValidationErrorKind.MnemonicStartsWithNumber, "The mnemonic may not start with a digit.")
                End Select
                If AllFields.Any(Function(f) f IsNot Field AndAlso f.NumericID <> Field.NumericID AndAlso f.Mnemonic.Equals(Field.Mnemonic, StringComparison.OrdinalIgnoreCase)) Then
                    add(WbsFieldValidationErrorKind.MnemonicIsNotUnique, "Another field has the mnemonic " & Field.Mnemonic & ".")
                End If
            End If
            If (Field.Kind = WbsFieldKind.ProgressFieldReference) AndAlso Field.ProgressField = "" Then
                add(WbsFieldValidationErrorKind.ProgressFieldNotSpecified, "The progress field refers to no field.")
            End If
            If Field.BreakdownInfo.MasterBreakdown IsNot Nothing AndAlso Field.BreakdownInfo.MasterBreakdown.BreakdownMainField = "" Then
                add(WbsFieldValidationErrorKind.BreakdownMainFieldNotDefined, "The breakdown has no main field.")
            End If
            Return result
        End Function

        ''' <summary>The fields a progress field may refer to: the fields that give a quantity of realisation (numeric, not progress fields themselves).</summary>
        Public Function GetValidProgressFields(ByVal Fields As IEnumerable(Of WbsField)) As IEnumerable(Of WbsField)
            Return Fields.Where(Function(f) f.Kind <> WbsFieldKind.ProgressFieldReference AndAlso f.Kind <> WbsFieldKind.ProgressField AndAlso
                                            (f.ReturnValueToQuantityOfProgress OrElse f.ReturnValueToQuantityOfEstimate OrElse f.DataType = WbsFieldDataType.Number)).ToList()
        End Function

        Public Function ValidateFieldsCount(ByVal Fields As IEnumerable(Of WbsField)) As ValidationResult
            Dim result As New ValidationResult
            If Fields.Count() > MaximumNumberOfFields Then
                result.Errors.Add(New WbsFieldValidationError("There are more than " & MaximumNumberOfFields & " fields.", WbsFieldValidationErrorKind.TooManyFields, -1, Nothing))
            End If
            Return result
        End Function

        ''' <summary>Checks the edited fields together (each field, and the references of the progress fields).</summary>
        Public Function ValidateRepositoryConsistency(ByVal OriginalFields As IEnumerable(Of WbsField), ByVal EditedFields As IEnumerable(Of WbsField)) As ValidationResult
            Dim result As New ValidationResult
            For Each f In EditedFields
                result.Errors.AddRange(Validate(f, EditedFields).Errors)
                If f.ProgressField <> "" AndAlso Not EditedFields.Any(Function(o) o.Mnemonic.Equals(f.ProgressField, StringComparison.OrdinalIgnoreCase)) Then
                    result.Errors.Add(New WbsFieldValidationError("The progress field " & f.Mnemonic & " refers to a field that does not exist.", WbsFieldValidationErrorKind.ProgressFieldPointsToInvalidField, f.NumericID, f.ProgressField))
                End If
            Next
            Return result
        End Function

        ''' <summary>A mnemonic made from the field's one that no other field has ("Name", "Name2", ...).</summary>
        Public Function GenerateUniqueMnemonic(ByVal Field As WbsField, ByVal AllFields As IEnumerable(Of WbsField)) As String
            Dim baseName As String = If(String.IsNullOrEmpty(Field.Mnemonic), "Field", Field.Mnemonic)
            Dim candidate As String = baseName
            Dim n As Integer = 2
            While AllFields.Any(Function(f) f IsNot Field AndAlso f.Mnemonic.Equals(candidate, StringComparison.OrdinalIgnoreCase))
                candidate = baseName & n
                n += 1
            End While
            Return candidate
        End Function

        ''' <summary>The numeric fields of the minutes a breakdown may sum, keyed by their ColumnID; GroupSellingTotalPrice (the selling price of the groups) shares the definition of LineSellingTotalPrice.</summary>
        Public Function GetValidBreakdownMainFields() As Dictionary(Of String, ColumnDefiner)
            Dim result As New Dictionary(Of String, ColumnDefiner)
            Dim map = _Repository.OwnerEstimate.GetColumnDefinitionMap()
            For Each kvp In map
                If Not kvp.Value.ReservedForSystem AndAlso IsNumberFormat(kvp.Value.FieldFormat) Then result(kvp.Key) = kvp.Value
            Next
            If map.ContainsKey(ColumnId.LineSellingTotalPrice) Then result(ColumnId.GroupSellingTotalPrice) = map(ColumnId.LineSellingTotalPrice)
            Return result
        End Function

        ''' <summary>
        ''' The text fields of the minutes a breakdown may split by, keyed by their ColumnID; a field holding
        ''' a currency code is offered twice, the second time as "ColumnID#" (the amounts kept in their own currency).
        ''' </summary>
        Public Function GetValidBreakdownByFields() As Dictionary(Of String, ColumnDefiner)
            Dim result As New Dictionary(Of String, ColumnDefiner)
            For Each kvp In _Repository.OwnerEstimate.GetColumnDefinitionMap()
                If kvp.Value.ReservedForSystem OrElse Not IsTextFormat(kvp.Value.FieldFormat) Then Continue For
                result(kvp.Key) = kvp.Value
                If kvp.Value.HardColumnName.StartsWith("Currency", StringComparison.OrdinalIgnoreCase) Then result(kvp.Key & "#") = kvp.Value
            Next
            Return result
        End Function

        ''' <summary>Whether a breakdown of this main field may be split by the values of another field (the fields of the minute rows; not the grouped selling price nor the fields of the WBS).</summary>
        Public Function IsAllowedBreakdownByField(ByVal BreakdownMainField As String) As Boolean
            Dim cd = MainFieldDefinition(BreakdownMainField)
            If cd Is Nothing OrElse String.Equals(BreakdownMainField, ColumnId.GroupSellingTotalPrice, StringComparison.OrdinalIgnoreCase) Then Return False
            Return Not IsFieldOfTheWbs(cd)
        End Function

        ''' <summary>The values a breakdown-by field has in the minutes of the loaded version (without the "#" of a currency field).</summary>
        Public Function GetValidDiscreteValuesForBreakdownByField(ByVal BreakdownByField As String) As IEnumerable(Of String)
            Dim result As New List(Of String)
            Dim id As String = If(BreakdownByField, "").TrimEnd("#"c)
            If id = "" Then Return result
            Dim es = _Repository.OwnerEstimate
            Dim columns As New Dictionary(Of String, Integer) From {{id, 0}}
            Const ViewName As String = "WbsBreakdownValues"
            Try
                es.CreateMinutesView(Estimate.ViewType.Nomenclatures, columns, ViewName)
                Dim table = es.GetDataTable("SELECT DISTINCT [" & id.Replace("]", "]]") & "] AS V FROM temp." & ViewName &
                                            " WHERE ProgressStatementItBelongs = @Version AND LineNumber > 0", Estimate.P("@Version", es.ProgressStatement))
                For Each row As DataRow In table.Rows
                    Dim text = If(IsDBNull(row("V")), "", Convert.ToString(row("V"), Globalization.CultureInfo.CurrentCulture)).Trim()
                    If text <> "" AndAlso Not result.Contains(text) Then result.Add(text)
                Next
            Finally
                es.ExecSql("DROP VIEW IF EXISTS temp." & ViewName)
            End Try
            result.Sort(StringComparer.CurrentCultureIgnoreCase)
            Return result
        End Function

        ''' <summary>A unit field and the quantity of the WBS may be used with main fields that are numbers of the minute rows.</summary>
        Public Function IsAllowedShowTotalsAndUseUnit(ByVal BreakdownMainField As String) As Boolean
            Dim cd = MainFieldDefinition(BreakdownMainField)
            Return cd IsNot Nothing AndAlso IsNumberFormat(cd.FieldFormat) AndAlso Not IsFieldOfTheWbs(cd)
        End Function

        Private Function MainFieldDefinition(ByVal BreakdownMainField As String) As ColumnDefiner
            Dim cd As ColumnDefiner = Nothing
            If String.IsNullOrEmpty(BreakdownMainField) Then Return Nothing
            GetValidBreakdownMainFields().TryGetValue(BreakdownMainField, cd)
            Return cd
        End Function

        Private Shared Function IsFieldOfTheWbs(ByVal cd As ColumnDefiner) As Boolean
            Return cd.WBSOrientedReturnField OrElse cd.ColumnId = "WBS_Level" OrElse cd.FromWhichTable = FromWhichTableEnum.WBSTable OrElse
                   cd.FromWhichTable = FromWhichTableEnum.PSPTable OrElse cd.FromWhichTable = FromWhichTableEnum.BoQTableItself
        End Function

        Private Shared Function IsNumberFormat(ByVal Format As FieldFormat) As Boolean
            Return Format = FieldFormat.FldDouble OrElse Format = FieldFormat.FldInteger OrElse Format = FieldFormat.yValue
        End Function

        Private Shared Function IsTextFormat(ByVal Format As FieldFormat) As Boolean
            Return Format = FieldFormat.FldString OrElse Format = FieldFormat.FldLongText OrElse Format = FieldFormat.TypeNonValidatedString OrElse
                   Format = FieldFormat.FREE_TEXT_LIST OrElse Format = FieldFormat.FREE_TEXT_WINDOW
        End Function

    End Class

End Namespace
