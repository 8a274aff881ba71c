Imports System.Data

Namespace QDAPI

    Partial Public Class Estimate

#Region "Nomenclatures"

        ' The nomenclatures list the rows of the minutes grouped by a field (the articles: same
        ' reference, description...) and sorted by another, with their quantities and amounts summed.

        ''' <summary>The name a field is shown under (its shown name, or its ColumnID).</summary>
        Private Shared Function ShownNameOf(definition As DataRow) As String
            Dim shown As String = CStr(definition("ShownFieldName"))
            Return If(shown = "", CStr(definition("ColumnID")), shown)
        End Function

        ''' <summary>The fields the nomenclatures may be grouped by (shown name, ColumnID): the texts of the articles and of the rows.</summary>
        Public ReadOnly Property GroupbySortedList As SortedList(Of String, String)
            Get
                Dim result As New SortedList(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
                For Each name In {"Description", "Reference", "Manufacturer", "Family", "UserDefinedField", "Supplier", "Unit"}
                    result(name) = name
                Next
                For Each kvp In LoadMinuteFieldDefinitions()
                    If CInt(kvp.Value("ReservedForSystem")) <> 0 Then Continue For
                    Dim place = ResolveMinuteField(kvp.Key, Nothing)
                    Dim isText As Boolean = IsTextFieldFormat(CInt(kvp.Value("FieldFormat"))) OrElse (place IsNot Nothing AndAlso place.IsText AndAlso Not place.IsBlob)
                    If Not isText Then Continue For
                    Dim shown = ShownNameOf(kvp.Value)
                    If result.ContainsValue(kvp.Key) Then Continue For
                    If result.ContainsKey(shown) Then shown &= " (" & kvp.Key & ")"
                    result(shown) = kvp.Key
                Next
                Return result
            End Get
        End Property

        ''' <summary>The fields the nomenclatures may be sorted by (shown name, ColumnID): those of the grouping and the numbers of the rows.</summary>
        Public ReadOnly Property SortBySortedList As SortedList(Of String, String)
            Get
                Dim result = GroupbySortedList
                For Each name In {"Quantity", "CostPerUnit", "TotalCost", "LineSellingPricePerUnit", "LineSellingTotalPrice"}
                    If Not result.ContainsValue(name) Then result(name) = name
                Next
                For Each kvp In LoadMinuteFieldDefinitions()
                    If CInt(kvp.Value("ReservedForSystem")) <> 0 OrElse result.ContainsValue(kvp.Key) Then Continue For
                    Dim shown = ShownNameOf(kvp.Value)
                    If result.ContainsKey(shown) Then shown &= " (" & kvp.Key & ")"
                    result(shown) = kvp.Key
                Next
                Return result
            End Get
        End Property

        ''' <summary>
        ''' The fields the nomenclatures sum to give their amounts: the costs (and, with Selling, the
        ''' selling prices) of the rows and of their sets of fields.
        ''' </summary>
        Public Function GetFieldsForNomenCalc(Selling As Boolean) As List(Of String)
            Dim result As New List(Of String) From {"CostPerUnit", "TotalCost"}
            If Selling Then result.AddRange({"LineSellingPricePerUnit", "LineSellingTotalPrice"})
            Dim costColumns As String() = {"TotalMaterial", "RealCostPerUnitMT", "TotalTime", "TotalCostForTime", "CostForTimePerUnit", "TotalCostPL", "TotalTimePL"}
            Dim sellingColumns As String() = {"RealSellingPricePerUnitMT", "RealSellingPricePerUnitWF"}
            ' the fields of the sets (MATERIAL_TotalCost...) by the column they stand for
            Dim setColumns = costColumns.Concat(If(Selling, sellingColumns, New String() {})).ToList()
            For Each kvp In LoadMinuteFieldDefinitions()
                If CStr(kvp.Value("SetOfFields")) <> "" AndAlso setColumns.Contains(CStr(kvp.Value("HardColumnName"))) AndAlso Not result.Contains(kvp.Key) Then result.Add(kvp.Key)
            Next
            For Each kvp In LoadMinuteFieldDefinitions()
                If CInt(kvp.Value("IsPartOfCostPerUnit")) <> 0 OrElse (Selling AndAlso CInt(kvp.Value("IsPartOfSellingPricePerUnit")) <> 0) Then
                    If Not result.Contains(kvp.Key) Then result.Add(kvp.Key)
                End If
            Next
            Return result
        End Function

#End Region

    End Class

End Namespace
