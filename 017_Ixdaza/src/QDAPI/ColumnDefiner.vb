Namespace QDAPI

    ''' <summary>
    ''' The definition of one column (field) of the minutes, the WBS or a database, as stored in the
    ''' column definitions of an estimate (MinColsDefinition and MinColsFormatting). Names are
    ''' multi-language texts (see LocaliseUserSettingsAPI); the *L properties give one language.
    ''' </summary>
    Public Class ColumnDefiner
        ' Identity and storage
        Public ColumnId As String = ""
        Public HardColumnName As String = ""
        Public TableName As String = ""
        Public RowId As Integer
        Public FromWhichTable As FromWhichTableEnum
        Public FromWhichTableWBS As FromWhichTableEnum
        Public FieldFormat As Ixdaza.CommonApi.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldString
        Public FieldSize As Integer = 255
        Public SetOfFields As String = ""
        Public ReplacementColumnId As String = ""
        Public UseWhat As UseWhatEnum
        ''' <summary>For list fields: the values of a series (value, text).</summary>
        Public Series As Dictionary(Of String, String)
        Public MyAPI As Common
        ' Names (multi-language texts)
        Public ShownFieldName As String = ""
        Public ParentName As String = ""
        Public SetOfFieldName As String = ""
        Public Comment As String = ""
        ' Position and layout in the views
        Public PositionOfField As Integer
        Public SystemPositionOfField As Integer
        Public NrOfPositions As Integer = 1
        Public Width As Double = 10
        Public Visible As Integer = 1
        Public IsVisible As Boolean = True
        Public HideInEstimate As Integer
        Public HideInProgress As Integer
        Public HideInCore As HideInView
        Public HideInDatabaseOfEstimate As HideInView
        Public HideInOverheadMinute As HideInView
        Public Collapsed As Integer
        Public HAlign As SpreadsheetGear.HAlign = SpreadsheetGear.HAlign.General
        Public VAlign As SpreadsheetGear.VAlign = SpreadsheetGear.VAlign.Top
        Public DoNotWordWrap As Boolean
        Public BackColor As Color = Color.Empty
        Public ForeColor As Color = Color.Empty
        Public FontName As String = ""
        Public FontSize As Integer
        Public NumberFormat As String = ""
        Public ConditionalFormat As String = ""
        ' Behaviour
        Public AllowEntry As Integer = 1
        Public AllowEntryDef As Integer = 1
        Public AllowEntryForEditing As Integer = 1
        Public Allowed As Integer = 1
        Public AllowedDef As Integer = 1
        Public AllowedInBottom As Integer = 1
        ''' <summary>1 when the field is shown in the bottom pane of the minutes.</summary>
        Public VisibleInBottom As Integer = 1
        Public AllowedInHeadersAndWBS As Boolean
        Public ListBox As Integer
        Public ListBoxData As String = ""
        Public TreeStructure As Integer
        Public SharedField As Integer
        Public ReservedForSystem As Boolean
        Public Formula As String = ""
        Public ColumnXLFormula As String = ""
        Public FormulaOnGroups As String = ""
        Public SumType As ESumType
        Public SumGroupsKind As Integer
        Public NeedsSum As Boolean
        Public DefaultValue As Object
        Public DefaultValueNumericField As Double
        Public DefaultValueTextField As String = ""
        Public ShowDefaultValue As Integer
        Public ReplaceWhenUpdating As Ixdaza.CommonApi.FieldReplaceWhenUpdatingKind
        Public ProgressField As String = ""
        Public ProgressLevel As Integer
        Public IsPartOfCostPerUnit As Integer
        Public IsPartOfSellingPricePerUnit As Integer
        Public IsCurrencyField As Boolean
        Public IsUniqueField As Boolean
        Public ForArticles As Integer
        ''' <summary>1 when the field is also a field of the sets (group databases), as ForArticles for the article databases.</summary>
        Public ForSets As Integer
        Public ForNomsInsteadOfMins As Integer
        Public DontTakeWhileSortingNoms As Integer
        Public DifferentiatorForArticles As Boolean
        Public WBSOrientedReturnField As Boolean
        Public IsHostingOriented As Boolean
        Public IsHostingOrientedAll As Boolean
        Public IsWBSOrHostingOriented As Boolean
        Public FieldBehavior As String = ""
        Public AccessibleInEnterpriseEdition As Boolean = True
        Public AccessibleInSmallBusinessEdition As Boolean = True
        Public AccessibleInFreeEdition As Boolean = True
        ''' <summary>For a field of a time frame: the unit of its values (h, d...) and the period of its columns.</summary>
        Public UnitOfTheList As String = ""
        Public Period As EPeriod = EPeriod.Month
        ''' <summary>Copy the value across a group / a set when rows are copied (persisted with the field).</summary>
        Public CopyInsideGroup As Boolean
        Public CopyInsideSet As Boolean

        ''' <summary>The values of AllowEntry.</summary>
        Public Enum AllowedEntry
            NoEntry = 0
            NotEditable = 1
            Editable = 2
            OnlyEditable = 3
        End Enum

        Public Sub New()
        End Sub

        ''' <summary>A field described in one call (the columns a management database exposes).</summary>
        Public Sub New(ByVal HardColumnName As String, ByVal ColumnId As String, ByVal FromWhichTable As FromWhichTableEnum, ByVal ShownFieldName As String,
                       ByVal FieldFormat As Ixdaza.CommonApi.FieldFormat, ByVal FieldSize As Integer, ByVal DefaultValue As Object,
                       ByVal AllowEntry As Common.AllowEntryE, ByVal MyAPI As Common)
            Me.HardColumnName = If(HardColumnName, "")
            Me.ColumnId = If(ColumnId, "")
            Me.FromWhichTable = FromWhichTable
            Me.ShownFieldName = If(ShownFieldName, "")
            Me.FieldFormat = FieldFormat
            Me.FieldSize = FieldSize
            Me.DefaultValue = DefaultValue
            Me.AllowEntry = CInt(AllowEntry)
            Me.MyAPI = MyAPI
        End Sub

        Public Property _AllowEntry As Integer
            Get
                Return AllowEntry
            End Get
            Set(value As Integer)
                AllowEntry = value
            End Set
        End Property

        Public Property _ReservedForSystem As Boolean
            Get
                Return ReservedForSystem
            End Get
            Set(value As Boolean)
                ReservedForSystem = value
            End Set
        End Property

        ''' <summary>The parent name in every language, as stored ("default{FR}texte").</summary>
        Public ReadOnly Property ParentNameMultiLang As String
            Get
                Return If(ParentName, "")
            End Get
        End Property

        ''' <summary>The languages the names of the field are written in (the default text first, as "").</summary>
        Private Function NameLanguages() As List(Of String)
            Dim result As New List(Of String) From {""}
            For Each name In {ShownFieldName, ParentName, SetOfFieldName}
                For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(If(name, ""), "\{([^}]+)\}")
                    Dim code = m.Groups(1).Value.ToUpperInvariant()
                    If Not result.Contains(code) Then result.Add(code)
                Next
            Next
            Return result
        End Function

        ''' <summary>The shown name in every language of the field ("default{FR}texte"); with WithSetName, "set / field" in each language.</summary>
        Public Function ShownFieldNameMultilang(Optional ByVal WithSetName As Boolean = False) As String
            If Not WithSetName Then Return If(ShownFieldName, "")
            Dim result As String = ""
            For Each code In NameLanguages()
                result = LocaliseUserSettingsAPI.WriteLocalizedStringToMultiLanguage(ShownName(code), result, code)
            Next
            Return result
        End Function

        ''' <summary>
        ''' A formula (without "=") giving the shown name in the language held by a name of the workbook:
        ''' MULTILANG(LanguageVariable; "default"; "{FR}texte"...), as the reports write their titles.
        ''' </summary>
        Public Function ShownNameAsMultiLangFormula(ByVal LanguageVariable As String, Optional ByVal WithoutSetName As Boolean = False) As String
            Dim parts As New List(Of String)
            For Each code In NameLanguages()
                Dim text = ShownNameNoSlash(code, WithoutSetName, False)
                parts.Add("""" & If(code = "", "", "{" & code & "}") & text.Replace("""", """""") & """")
            Next
            Return "MULTILANG(" & LanguageVariable & Common.ListSeparator & String.Join(Common.ListSeparator, parts) & ")"
        End Function

        ''' <summary>The mnemonic as formulas write it: "[ColumnId]".</summary>
        Public ReadOnly Property ColumnIDWithBrackets As String
            Get
                Return "[" & ColumnId & "]"
            End Get
        End Property

        Public Function ShownFieldNameL(Optional ByVal Language As String = "") As String
            Return LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(ShownFieldName, Language)
        End Function

        Public Function get_ShownFieldNameL(Optional ByVal Language As String = "") As String
            Return ShownFieldNameL(Language)
        End Function

        Public Function ParentNameL(Optional ByVal Language As String = "") As String
            Return LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(ParentName, Language)
        End Function

        Public Function get_ParentNameL(Optional ByVal Language As String = "") As String
            Return ParentNameL(Language)
        End Function

        Public Function SetOfFieldNameL(Optional ByVal Language As String = "") As String
            Return LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(SetOfFieldName, Language)
        End Function

        Public Function get_SetOfFieldNameL(Optional ByVal Language As String = "") As String
            Return SetOfFieldNameL(Language)
        End Function

        ''' <summary>The name shown in the views: "set / field" for the fields of a set, the field name otherwise.</summary>
        Public Function ShownName(Optional ByVal Language As String = "") As String
            Dim setName As String = SetOfFieldNameL(Language)
            If setName = "" Then setName = ParentNameL(Language)
            If setName = "" Then Return ShownFieldNameL(Language)
            Return setName & " / " & ShownFieldNameL(Language)
        End Function

        ''' <summary>The shown name in the language of the user interface.</summary>
        Public Function ShownNameCur(Optional ByVal Language As String = "") As String
            Return ShownName(If(Language = "", LocaliseUserSettingsAPI.CurrentLanguage, Language))
        End Function

        ''' <summary>The shown name with a space instead of the separator; optionally without the set name or in capitals.</summary>
        Public Function ShownNameNoSlash(Optional ByVal Language As String = "", Optional ByVal WithoutSetName As Boolean = False, Optional ByVal UpperCase As Boolean = False) As String
            Dim result As String = If(WithoutSetName, ShownFieldNameL(Language), ShownName(Language).Replace(" / ", " "))
            Return If(UpperCase, result.ToUpper(), result)
        End Function

        Public Function ShownFieldNameLCur(Optional ByVal Language As String = "", Optional ByVal WithSetName As Boolean = False, Optional ByVal UpperCase As Boolean = False) As String
            Dim result As String = If(WithSetName, ShownNameCur(Language), ShownFieldNameL(If(Language = "", LocaliseUserSettingsAPI.CurrentLanguage, Language)))
            Return If(UpperCase, result.ToUpper(), result)
        End Function

        ''' <summary>Whether the field shows in the current view: in a progress statement, or in the estimate.</summary>
        Public Function IsVisibleRelatedToProgress(Optional ByVal InProgressStatement As Boolean = False) As Boolean
            Return If(InProgressStatement, HideInProgress = 0, HideInEstimate = 0)
        End Function

        ''' <summary>Whether the field belongs to the WBS (a return field of the WBS, or hosted by it when AlsoHosting).</summary>
        Public Function IsWBSOriented(ByVal AlsoHosting As Boolean) As Boolean
            Return WBSOrientedReturnField OrElse (AlsoHosting AndAlso IsHostingOriented)
        End Function

        Public Function Clone() As ColumnDefiner
            Dim c = CType(MemberwiseClone(), ColumnDefiner)
            If Series IsNot Nothing Then c.Series = New Dictionary(Of String, String)(Series)
            Return c
        End Function

        ''' <summary>The definition as text, one "Field=Value" line per field (colours as ARGB, series as "value|text" pairs).</summary>
        Public Function ToStorageString() As String
            Dim sb As New Text.StringBuilder
            For Each f In GetType(ColumnDefiner).GetFields()
                Dim v = f.GetValue(Me)
                If v Is Nothing OrElse f.FieldType Is GetType(Common) Then Continue For
                Dim s As String
                If TypeOf v Is Color Then
                    Dim c = DirectCast(v, Color)
                    If c.IsEmpty Then Continue For
                    s = c.ToArgb().ToString(Globalization.CultureInfo.InvariantCulture)
                ElseIf TypeOf v Is Dictionary(Of String, String) Then
                    s = String.Join(ChrW(2), DirectCast(v, Dictionary(Of String, String)).Select(Function(kvp) kvp.Key & ChrW(3) & kvp.Value))
                ElseIf TypeOf v Is IConvertible Then
                    s = Convert.ToString(If(f.FieldType.IsEnum, CObj(Convert.ToInt64(v)), v), Globalization.CultureInfo.InvariantCulture)
                Else
                    Continue For
                End If
                sb.Append(f.Name).Append("="c).Append(Comments.Escape(s)).Append(vbLf)
            Next
            Return sb.ToString()
        End Function

        Public Shared Function FromStorageString(ByVal Text As String) As ColumnDefiner
            Dim cd As New ColumnDefiner
            If String.IsNullOrEmpty(Text) Then Return cd
            Dim inv = Globalization.CultureInfo.InvariantCulture
            For Each line In Text.Split(ControlChars.Lf)
                Dim eq As Integer = line.IndexOf("="c)
                If eq <= 0 Then Continue For
                Dim f = GetType(ColumnDefiner).GetField(line.Substring(0, eq))
                If f Is Nothing Then Continue For
                Dim s As String = Comments.Unescape(line.Substring(eq + 1))
                Try
                    If f.FieldType Is GetType(Color) Then
                        f.SetValue(cd, Color.FromArgb(Integer.Parse(s, inv)))
                    ElseIf f.FieldType Is GetType(Dictionary(Of String, String)) Then
                        Dim d As New Dictionary(Of String, String)
                        For Each pair In s.Split(ChrW(2))
                            Dim kv = pair.Split(ChrW(3))
                            If kv.Length = 2 Then d(kv(0)) = kv(1)
                        Next
                        f.SetValue(cd, d)
                    ElseIf f.FieldType.IsEnum Then
                        f.SetValue(cd, [Enum].ToObject(f.FieldType, Long.Parse(s, inv)))
                    ElseIf f.FieldType Is GetType(Object) Then
                        f.SetValue(cd, s)
                    Else
                        f.SetValue(cd, Convert.ChangeType(s, f.FieldType, inv))
                    End If
                Catch ex As FormatException
                End Try
            Next
            Return cd
        End Function

        Public Enum ESumType
            NotDefined
            Sum
            Min
            Max
            SumGroup
            cumulativeSum
            Display_No_Sum
            userEditableOnce
            Custom_with_subtotals
            FixedLevelValue
            AverageInGroups
            GroupMean
            MeanOnSelection
            MeanByWbsLevel
        End Enum

        Public Enum HideInView
            HideFalse
            HideTrue
        End Enum

        <Flags>
        Public Enum COLCOLLAPSED
            UserUnCollapsed = 0
            UserCollapsed = 1
        End Enum

        <Flags>
        Public Enum eAllowEntry
            [None] = 0
            Edit = 1
            List = 2
            Input
        End Enum

        Public Enum eSharedField
            NotShared
            SharedField
        End Enum

        Public Enum eListBoxIds
            [None]
            CMT
            CWF
        End Enum

        Public Enum ListBoxes
            NoListBox
            HasListBoxSpecified
            HasMultiDimensionalListBoxSpecified
        End Enum

        Public Enum AllowEntryStatus
            [None] = 0
            Allowed = 1
        End Enum

    End Class

    Public Class clColumnDefinition
        <Flags>
        Public Enum AllowEntryEnum
            [None] = 0
            Editable = 1
            List = 2
            ImportedColumn = 4
        End Enum
    End Class

    ''' <summary>A column of the management database as the view model shows it.</summary>
    Public Class ColumnVM
        Public Property RowID As Integer
        ''' <summary>The table (tab) of the management database the column belongs to.</summary>
        Public Property BelongsToID As Integer
        Public Property Mnemonic As String = ""
        Public Property FirstHeader As String = ""
        ''' <summary>The header in every language ("default{FR}texte").</summary>
        Public Property FirstHeaderAll As String = ""
        Public Property ParentColumn As String = ""
        Public Property Formula As String = ""
        Public Property DefaultValueNumericField As Double
        Public Property DefaultValueTextField As String = ""
        Public Property ListBoxData As String = ""
        Public Property IDToShow As Integer
        Public Property IsFreeField As Boolean
        Public Property IsIdentifier As Boolean
        Public Property IsVisible As Boolean = True
        Public Property FormattingAllowed As Boolean = True
        Public Property Position As Integer
        ''' <summary>0 = read only, 1 = read/write.</summary>
        Public Property ReadWrite As Integer
        ''' <summary>The numbers of Database_Management_API.UseWhat and .WhichTotal (032).</summary>
        Public Property UseWhatEnum As Integer
        Public Property WhichTotalEnum As Integer
    End Class

    ''' <summary>Identifiers of native columns of the minutes.</summary>
    Public Class ColumnId
        Public Const LineSellingTotalPrice As String = "LineSellingTotalPrice"
        Public Const GroupSellingTotalPrice As String = "GroupSellingTotalPrice"
    End Class

    ''' <summary>Names of the cost columns of the minutes.</summary>
    Public Class CC
        Public Const OtherCosts As String = "OtherCosts"
        Public Const ForcedTotalPrice As String = "ForcedTotalPrice"
        Public Const ForcedUnitPrice As String = "ForcedUnitPrice"
    End Class

End Namespace
