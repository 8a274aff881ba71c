' Builds the column definitions that a new estimate starts with, from a table of pipe-separated
' lines describing the native fields. Each read of DefaultColumnsSettings parses every line of
' NativeFields. It maps the format token to a field format, number format and alignment. It then
' derives the currency flag, set membership, entry permissions, summing and visibility from the
' parsed values. NativeSets gives each set its shown name, looked up by the ColumnId prefix of
' that set's fields, so every such prefix in NativeFields must be a key of this dictionary.
Namespace QDAPI

    Partial Public Class Common

        ' The native fields of a new estimate: the columns of the table Minutes and the fields of the
        ' two sets every new estimate has (MATERIAL, WORKFORCE). One line per field:
        ' ColumnID | HardColumnName | table (FromWhichTableEnum) | format | width | position | for articles | reserved | name{FR}nom
        ' Position > 0 = shown in the default view, in that order. The set fields are named SET_short name.
        Private Shared ReadOnly NativeFields As String() = {
            "RowID|RowID|0|Integer|8|0|1|1|Row ID{FR}N° de ligne",
            "TaskIndex|TaskIndex|0|String|24|0|0|1|Task{FR}Tâche",
            "LineNumber|LineNumber|0|Numeric|6|0|0|1|Line{FR}Ligne",
            "Guid|Guid|0|Guid|10|0|0|1|Guid{FR}Guid",
            "Description|Description|0|String|45|1|1|0|Description{FR}Désignation",
            "Reference|Reference|0|String|15|2|1|0|Reference{FR}Référence",
            "Manufacturer|Manufacturer|0|String|15|3|1|0|Manufacturer{FR}Fabricant",
            "Family|Family|0|String|12|0|1|0|Family{FR}Famille",
            "UserDefinedField|UserDefinedField|0|String|12|0|1|0|User field{FR}Champ utilisateur",
            "Supplier|Supplier|0|String|12|0|1|0|Supplier{FR}Fournisseur",
            "Unit|Unit|0|String|6|4|1|0|Unit{FR}Unité",
            "Quantity|Quantity|0|Double|10|5|0|0|Quantity{FR}Quantité",
            "QuantityPerUnit|QuantityPerUnit|0|Double|10|0|1|0|Quantity per unit{FR}Quantité par unité",
            "ArticleDate|ArticleDate|0|Date|10|0|1|0|Article date{FR}Date de l'article",
            "AlterDate|AlterDate|0|Date|10|0|0|1|Modified on{FR}Modifié le",
            "DatabasePath|DatabasePath|0|Integer|4|0|1|1|Database path{FR}Chemin de la base",
            "DatabaseSource|DatabaseSource|0|String|20|0|1|1|Database{FR}Base de données",
            "SetDepth|SetDepth|0|Integer|4|0|0|1|Depth in set{FR}Profondeur dans l'ouvrage",
            "SetVisibility|SetVisibility|0|Integer|4|0|0|1|Visible in set{FR}Visible dans l'ouvrage",
            "IsGroupHeader|IsGroupHeader|0|Integer|4|0|0|1|Group header{FR}En-tête de groupe",
            "InternalArticleName|InternalArticleName|0|String|15|0|0|1|Internal article{FR}Article interne",
            "ReferenceToInternalArticle|ReferenceToInternalArticle|0|String|15|0|0|1|Reference to internal article{FR}Référence à l'article interne",
            "FreeField|FreeField|0|String|12|0|0|1|Flags{FR}Indicateurs",
            "LineColor|LineColor|0|Integer|4|0|0|1|Colour marking{FR}Marque de couleur",
            "NewFreeTextField|NewFreeTextField|0|LongText|12|0|0|1|Comments{FR}Commentaires",
            "EmbeddedExcel|EmbeddedExcel|0|LongBinary|6|0|1|0|Workbook{FR}Classeur",
            "EmbeddedWord|EmbeddedWord|0|EmbeddedWord|6|0|1|0|Document{FR}Document",
            "SetImage|SetImage|0|LongBinary|6|0|0|1|Image of set{FR}Image de l'ouvrage",
            "EmbeddedExcelNeedsCalc|EmbeddedExcelNeedsCalc|0|Integer|4|0|0|1|Workbook to compute{FR}Classeur à calculer",
            "WorkbookID|WorkbookID|0|String|10|0|0|1|Workbook ID{FR}ID du classeur",
            "DataIsWrong|DataIsWrong|0|Integer|4|0|0|1|To compute{FR}À calculer",
            "SellingDataIsWrong|SellingDataIsWrong|0|Integer|4|0|0|1|Selling price to compute{FR}Prix de vente à calculer",
            "SumForced|SumForced|0|Integer|4|0|0|1|Forced sum{FR}Somme forcée",
            "SumGroupQuantities|SumGroupQuantities|0|Integer|4|0|0|1|Sum of group quantities{FR}Somme des quantités du groupe",
            "TakeForcedSellingPrice|TakeForcedSellingPrice|0|Boolean|6|0|0|0|Take forced selling price{FR}Prendre le prix de vente forcé",
            "CostPerUnit|CostPerUnit|0|Double|12|6|0|0|Cost per unit{FR}Coût unitaire",
            "TotalCost|TotalCost|0|Double|12|7|0|0|Total cost{FR}Coût total",
            "CalculatedSellingPricePerUnit|CalculatedSellingPricePerUnit|0|Double|12|0|0|1|Calculated selling price per unit{FR}Prix de vente unitaire calculé",
            "LineSellingPricePerUnit|LineSellingPricePerUnit|0|Double|12|8|0|0|Selling price per unit{FR}Prix de vente unitaire",
            "LineSellingTotalPrice|LineSellingTotalPrice|0|Double|12|9|0|0|Total selling price{FR}Prix de vente total",
            "ForcedSellingPricePerUnit|ForcedSellingPricePerUnit|0|Double|12|0|1|0|Forced selling price per unit{FR}Prix de vente unitaire forcé",
            "CurrencyOfForcedPrice|CurrencyOfForcedPrice|0|String|6|0|1|0|Currency of forced price{FR}Devise du prix forcé",
            "TaskInGantt|TaskInGantt|0|String|10|0|0|0|Task in Gantt{FR}Tâche du Gantt",
            "QuantityInBase|QuantityInBase|0|Double|10|0|0|1|Quantity in database{FR}Quantité dans la base",
            "QuantityInBaseFromHat|QuantityInBaseFromHat|0|Double|10|0|0|1|Quantity in database (overhead){FR}Quantité dans la base (chapeau)",
            "FORMULA_FOR_QUANTITY|FORMULA_FOR_QUANTITY|0|String|20|0|0|0|Formula for quantity{FR}Formule de quantité",
            "EVALUATED_QUANTITY|EVALUATED_QUANTITY|0|Double|10|0|0|1|Evaluated quantity{FR}Quantité évaluée",
            "VARIABLES_FOR_SETS|VARIABLES_FOR_SETS|0|String|20|0|1|0|Variables of set{FR}Variables d'ouvrage",
            "THROUGHPUT_PACE|THROUGHPUT_PACE|0|Double|10|0|1|0|Throughput{FR}Cadence",
            "UNITSOFTHROUGHPUT|UNITSOFTHROUGHPUT|0|String|8|0|1|0|Unit of throughput{FR}Unité de cadence",
            "SYNCHRONIZEWHENUNIQUE|SYNCHRONIZEWHENUNIQUE|0|Boolean|6|0|1|0|Synchronize when unique{FR}Synchroniser si unique",
            "HAS_REFERENCE_IN_BOQ|HAS_REFERENCE_IN_BOQ|0|Boolean|6|0|0|1|Referenced in WBS{FR}Référencé dans le bordereau",
            "DEPTHLEVEL|DEPTHLEVEL|0|Integer|4|0|0|1|Depth level{FR}Niveau",
            "QuantityInMinutes|QuantityInMinutes|0|Double|10|0|0|1|Quantity in minutes{FR}Quantité dans les minutes",
            "QuantityInOptions|QuantityInOptions|0|Double|10|0|0|1|Quantity in options{FR}Quantité dans les options",
            "MATERIAL_KindID|MaterialKindID|1|String|8|10|1|0|Kind{FR}Type",
            "MATERIAL_Currency|CurrencyMT|1|String|6|0|1|0|Currency{FR}Devise",
            "MATERIAL_CostPerUnit|CostPerUnitMT|1|Double|12|11|1|0|Cost per unit{FR}Coût unitaire",
            "MATERIAL_Coefficient|CoefficientMT|1|Double|8|0|1|0|Coefficient{FR}Coefficient",
            "MATERIAL_TotalCost|TotalMaterial|1|Double|12|12|0|0|Total{FR}Total",
            "MATERIAL_RealCostPerUnit|RealCostPerUnitMT|1|Double|12|0|0|1|Real cost per unit{FR}Coût unitaire réel",
            "MATERIAL_SellingPricePerUnit|RealSellingPricePerUnitMT|1|Double|12|0|0|1|Selling price per unit{FR}Prix de vente unitaire",
            "MATERIAL_ForcedSellingPricePerUnit|ForcedSellingPricePerUnitMT|1|Double|12|0|1|0|Forced selling price per unit{FR}Prix de vente unitaire forcé",
            "MATERIAL_CurrencyOfForcedPrice|CurrencyOfForcedPriceMT|1|String|6|0|1|0|Currency of forced price{FR}Devise du prix forcé",
            "WORKFORCE_KindID|TimeKindID|2|String|8|13|1|0|Kind{FR}Type",
            "WORKFORCE_TimePerUnit|TimePerUnit|2|Double|10|14|1|0|Time per unit{FR}Temps unitaire",
            "WORKFORCE_Coefficient|CoefficientWF|2|Double|8|0|1|0|Coefficient{FR}Coefficient",
            "WORKFORCE_TotalTime|TotalTime|2|Double|10|15|0|0|Total time{FR}Temps total",
            "WORKFORCE_TotalCost|TotalCostForTime|2|Double|12|16|0|0|Total cost{FR}Coût total",
            "WORKFORCE_CostPerUnit|CostForTimePerUnit|2|Double|12|0|0|1|Cost per unit{FR}Coût unitaire",
            "WORKFORCE_SellingPricePerUnit|RealSellingPricePerUnitWF|2|Double|12|0|0|1|Selling price per unit{FR}Prix de vente unitaire",
            "WORKFORCE_ForcedSellingPricePerUnit|ForcedSellingPricePerUnitWF|2|Double|12|0|1|0|Forced selling price per unit{FR}Prix de vente unitaire forcé",
            "WORKFORCE_CurrencyOfForcedPrice|CurrencyOfForcedPriceWF|2|String|6|0|1|0|Currency of forced price{FR}Devise du prix forcé"}

        ''' <summary>
        ''' Keys must match the text before the first "_" in the ColumnId of every field whose table
        ''' is not Minutes. A prefix with no key here makes the lookup in DefaultColumnsSettings
        ''' throw KeyNotFoundException.
        ''' </summary>
        Private Shared ReadOnly NativeSets As New Dictionary(Of String, String) From {
            {"MATERIAL", "Material{FR}Matériel"}, {"WORKFORCE", "Workforce{FR}Main d'oeuvre"}}

        ''' <summary>
        ''' The fields every new estimate gets (a new array of new definitions at each call, so a
        ''' caller may change them). CreateEstimate writes them into the estimate.
        ''' </summary>
        Public Shared ReadOnly Property DefaultColumnsSettings As ColumnDefiner()
            Get
                ' The list is rebuilt on each read, so no ColumnDefiner is shared between two
                ' callers.
                Dim result As New List(Of ColumnDefiner)
                For Each line In NativeFields
                    ' Each line must split into at least nine parts, or indexing f(8) throws
                    ' IndexOutOfRangeException. A "|" inside a name would cut the shown name
                    ' short, because only the ninth part is kept.
                    Dim f = line.Split("|"c)
                    ' For the Quantity line this gives table 0, Width 10, PositionOfField 5,
                    ' ForArticles 0 and ReservedForSystem False. ForArticles keeps the raw number,
                    ' while ReservedForSystem becomes a Boolean only when the eighth part is
                    ' exactly "1". CInt and CDbl parse with the current culture, which is harmless
                    ' for these whole numbers.
                    Dim cd As New ColumnDefiner With {
                        .ColumnId = f(0), .HardColumnName = f(1), .FromWhichTable = CType(CInt(f(2)), FromWhichTableEnum),
                        .Width = CDbl(f(4)), .PositionOfField = CInt(f(5)),
                        .ForArticles = CInt(f(6)), .ReservedForSystem = f(7) = "1", .ShownFieldName = f(8)}
                    ' Each token sets the field format, and some tokens also set a display format
                    ' and alignment. Date, Guid and the long formats leave HAlign unchanged.
                    Select Case f(3)
                        Case "Integer" : cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldInteger : cd.NumberFormat = "0" : cd.HAlign = SpreadsheetGear.HAlign.Right
                        ' A whole number of the Numeric format: the minutes' search compares it as a number (the missing and bookmark lists reach a row by its LineNumber).
                        Case "Numeric" : cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.Numeric : cd.NumberFormat = "0" : cd.HAlign = SpreadsheetGear.HAlign.Right
                        ' "#,##0.00" shows amounts with group separators and two decimals, so
                        ' 1234.5 is displayed as 1,234.50.
                        Case "Double" : cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldDouble : cd.NumberFormat = "#,##0.00" : cd.HAlign = SpreadsheetGear.HAlign.Right
                        Case "Date" : cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldDate : cd.NumberFormat = "dd/mm/yyyy"
                        Case "Boolean" : cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldBoolean : cd.HAlign = SpreadsheetGear.HAlign.Center
                        Case "Guid" : cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldGuid
                        Case "LongText" : cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldLongText
                        Case "LongBinary" : cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldLongBinary
                        Case "EmbeddedWord" : cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.EmbeddedWord
                        ' "String", and any token not listed above, becomes FldString with no
                        ' number format.
                        Case Else : cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldString
                    End Select
                    ' Only Double fields get an explicit size of 8 bytes; other formats keep
                    ' whatever size ColumnDefiner gives them.
                    If cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldDouble Then cd.FieldSize = 8
                    ' Costs and prices are amounts of money (in the currency of the estimate or of their set).
                    cd.IsCurrencyField = cd.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldDouble AndAlso
                        (cd.HardColumnName.Contains("Cost") OrElse cd.HardColumnName.Contains("Price") OrElse cd.HardColumnName = "TotalMaterial")
                    ' Only set fields get a set name and the two cost/price flags; fields of the
                    ' Minutes table skip this block entirely.
                    If cd.FromWhichTable <> FromWhichTableEnum.Minutes Then
                        ' For "MATERIAL_CostPerUnit", IndexOf returns 8 and the prefix is
                        ' "MATERIAL". A set ColumnId without "_" would make Substring throw
                        ' ArgumentOutOfRangeException.
                        cd.SetOfFields = cd.ColumnId.Substring(0, cd.ColumnId.IndexOf("_"c))
                        cd.SetOfFieldName = NativeSets(cd.SetOfFields)
                        ' Exactly one field per set is flagged as part of the cost per unit:
                        ' CostPerUnitMT in MATERIAL and CostForTimePerUnit in WORKFORCE. The next
                        ' line does the same for the selling price per unit.
                        cd.IsPartOfCostPerUnit = If(cd.HardColumnName = "CostPerUnitMT" OrElse cd.HardColumnName = "CostForTimePerUnit", 1, 0)
                        cd.IsPartOfSellingPricePerUnit = If(cd.HardColumnName = "RealSellingPricePerUnitMT" OrElse cd.HardColumnName = "RealSellingPricePerUnitWF", 1, 0)
                    End If
                    ' Reserved fields have entry closed both now and by default. This runs before
                    ' the Select below, so that Select can still set AllowEntry for the fields it
                    ' names.
                    If cd.ReservedForSystem Then
                        cd.AllowEntry = 0
                        cd.AllowEntryDef = 0
                    End If
                    ' These cases override any AllowEntry value set earlier. AllowEntryDef is set
                    ' only by the reserved block above, so it is not changed for CostPerUnit or
                    ' LineSellingPricePerUnit.
                    Select Case cd.HardColumnName
                        ' The six quantity and total columns are summed cumulatively.
                        Case "Quantity", "TotalCost", "LineSellingTotalPrice", "TotalMaterial", "TotalTime", "TotalCostForTime"
                            ' Quantity is summed cumulatively but does not require a sum, unlike
                            ' the five money and time totals.
                            cd.NeedsSum = cd.HardColumnName <> "Quantity"
                            cd.SumType = ColumnDefiner.ESumType.cumulativeSum
                            ' Of the summed columns, only Quantity can be entered; totals such as
                            ' TotalCost are derived and therefore closed to entry.
                            cd.AllowEntry = If(cd.HardColumnName = "Quantity", 1, 0)
                        Case "CostPerUnit", "LineSellingPricePerUnit", "EVALUATED_QUANTITY"
                            ' These are computed values, so entry is closed even for the two
                            ' fields that are not reserved.
                            cd.AllowEntry = 0
                    End Select
                    ' Visible (as an integer) and IsVisible (as a Boolean) both follow
                    ' PositionOfField. Description, at position 1, is shown first, while Family,
                    ' at position 0, is hidden. The positions 1 to 16 in the table give the column
                    ' order of the default view.
                    cd.Visible = If(cd.PositionOfField > 0, 1, 0)
                    cd.IsVisible = cd.PositionOfField > 0
                    result.Add(cd)
                Next
                ' The array keeps the order of NativeFields: the Minutes fields first, then
                ' MATERIAL, then WORKFORCE.
                Return result.ToArray()
            End Get
        End Property

    End Class

End Namespace
