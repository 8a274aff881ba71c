' Works out, for a WBS, call-off-contract or minutes report, which estimate fields must be fetched
' and which worksheet column shows each one. It scans the expanded worksheet's columns from 26 to
' MaxCol and classifies each by its context. GetRelevantCols rebuilds the shared state from
' scratch: Fields (a set of field names to request, values left Nothing), VarInfoOnPosition
' (column position to field), the total, quantity, sorting and user column sets, and the
' per-progress-level language description and unit fields. Report-language fields are resolved
' before the scan so it can add them next to Description and Unit, and per-column language
' settings are applied after it so they replace what it set. Fixed bookkeeping fields are appended
' last, and the finished Fields set can then be handed to the estimate for collapsed-group
' calculation.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports Ixdaza.Macro
Imports Ixdaza.DynamicCompilation
Imports QDObjects = Ixdaza.CommonApi
Imports QDUserAPI = QDVUserAPI
Imports Ixdaza.Macro.Publisher
Imports Ixdaza.EditorConnector
Imports MelneRia

Namespace Quick_Devis.NET
    Partial Public Class clReportsWBS

        Inherits clReports
        Implements IEditColumns



        ''' <summary>
        ''' Takes no arguments and returns nothing. It reads ReportSettings, estimate,
        ''' ExpandedWorksheet, CondensedRefs, MaxCol and the two per-column language maps, and
        ''' writes its whole result into class fields.
        ''' </summary>
        Private Sub GetRelevantCols()

            ' Each call replaces these collections with new empty ones, so a previous call's
            ' results are discarded rather than merged. Fields works as a set of names, and every
            ' value added to it in this method is Nothing.
            Fields = New Dictionary(Of String, Dictionary(Of Integer, Object))
            TotalFields = New Dictionary(Of Integer, String)
            VisibleTotalFields = New Dictionary(Of Integer, String)
            QtyFields = New Dictionary(Of Integer, String)
            SortingColumns = New List(Of Integer)

            ' Column definitions keyed by field name. Later steps test membership here before
            ' requesting language, user and article fields, and they read SumType, ProgressField,
            ' ProgressLevel, FromWhichTable, FormulaOnGroups and SetOfFields from its entries.
            VarColsMinutes = estimate.GetColumnDefinitionMap(CType(0, QDAPI.Estimate.View), True, "")
            ' A SortedList, so positions are kept in ascending column order whatever order they
            ' are added in.
            VarInfoOnPosition = New SortedList(Of Integer, VarInfo)
            UserCols = New List(Of Integer)

            ' These two are cleared in place instead of recreated. Each maps a progress level to
            ' the name of that level's language-specific description or unit field.
            DescriptionFields.Clear()
            UnitFields.Clear()

            ' From their use below, ProgressExtensions maps a level number to the suffix appended
            ' to its field names, and ExtensionsProgress maps a suffix back to its level.
            ProgressExtensions = estimate.GetProgressExtensions()
            ExtensionsProgress = estimate.GetExtensionsProgess()

            ' Market-mode call-off contracts load coefficients and names from the overhead before
            ' any column is examined.
            If Me.ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.Market Then
                GetMarketCoefficientsAndNamesFromOverhead()
            End If

            If Me.ReportSettings.ReportLanguage <> "" Then

                ' Only two- or five-character codes are used. For example, "fr-FR" gives
                ' DESCRIPTION_FR_FR and "en" gives DESCRIPTION_EN, and nothing is recorded unless
                ' the definition map has that key.
                If Me.ReportSettings.ReportLanguage.Length = 5 OrElse
                    Me.ReportSettings.ReportLanguage.Length = 2 Then

                    ' With no per-column description languages at all, only the current progress
                    ' level gets the report-language field.
                    If ColumnDescLanguagesProgress.Count = 0 AndAlso
                            VarColsMinutes.ContainsKey("Description".ToUpper + "_" + Me.ReportSettings.ReportLanguage.Replace("-", "_")) Then
                        DescriptionFields.Add(estimate.ProgressStatement, "Description".ToUpper + "_" + Me.ReportSettings.ReportLanguage.Replace("-", "_"))
                    End If
                    ' Otherwise, each level whose per-column map is empty gets the report-language
                    ' field, and the definition test uses the name without any extension. Levels
                    ' other than the current one get their extension appended, and a level with no
                    ' known extension is skipped. Levels with per-column entries are resolved
                    ' after the scan.
                    For Each KeyId As Integer In ColumnDescLanguagesProgress.Keys
                        If ColumnDescLanguagesProgress(KeyId).Count = 0 AndAlso
                                VarColsMinutes.ContainsKey("Description".ToUpper + "_" + Me.ReportSettings.ReportLanguage.Replace("-", "_")) Then
                            If KeyId = estimate.ProgressStatement Then
                                DescriptionFields.Add(KeyId, "Description".ToUpper + "_" + Me.ReportSettings.ReportLanguage.Replace("-", "_"))
                            Else
                                If ProgressExtensions.ContainsKey(KeyId) Then
                                    DescriptionFields.Add(KeyId, "Description".ToUpper + "_" + Me.ReportSettings.ReportLanguage.Replace("-", "_") + ProgressExtensions(KeyId))
                                End If
                            End If
                        End If
                    Next
                    ' Units follow the same rules as descriptions, with the UNIT_ prefix.
                    If ColumnUnitLanguagesProgress.Count = 0 AndAlso
                            VarColsMinutes.ContainsKey("Unit".ToUpper + "_" + Me.ReportSettings.ReportLanguage.Replace("-", "_")) Then
                        UnitFields.Add(estimate.ProgressStatement, "Unit".ToUpper + "_" + Me.ReportSettings.ReportLanguage.Replace("-", "_"))

                    End If
                    For Each KeyId As Integer In ColumnUnitLanguagesProgress.Keys
                        If ColumnUnitLanguagesProgress(KeyId).Count = 0 AndAlso
                                VarColsMinutes.ContainsKey("Unit".ToUpper + "_" + Me.ReportSettings.ReportLanguage.Replace("-", "_")) Then
                            If KeyId = estimate.ProgressStatement Then
                                UnitFields.Add(KeyId, "Unit".ToUpper + "_" + Me.ReportSettings.ReportLanguage.Replace("-", "_"))
                            Else
                                If ProgressExtensions.ContainsKey(KeyId) Then
                                    UnitFields.Add(KeyId, "Unit".ToUpper + "_" + Me.ReportSettings.ReportLanguage.Replace("-", "_") + ProgressExtensions(KeyId))
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' Call-off contracts place their family grouping at position 24 or 25, below the
            ' scanned range that starts at 26, so it cannot clash with the positions added in the
            ' loop.
            If Me.ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then

                If estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.Market Then

                    ' COC_FAMILY is requested and sorted on only when it is defined, but position
                    ' 24 is mapped to it either way.
                    If VarColsMinutes.ContainsKey("COC_FAMILY") Then
                        If Not Fields.ContainsKey("COC_FAMILY") Then Fields.Add("COC_FAMILY", Nothing)
                        SortingColumns.Add(24)
                    End If

                    VarInfoOnPosition.Add(24, New VarInfo("COC_FAMILY"))

                ElseIf ReportSettings.ReportCoCWithDatabase OrElse ReportSettings.ReportCoCWithTable Then

                    ' In database or table mode, the family field is chosen from the tree
                    ' structure bound and mapped at position 25, also as a sorting column.
                    Dim coFamilyPrefixField As String = GetColumnIDAccordingToTreeStructureBound(Me.ReportSettings.TreeStructureBound)

                    If Not Fields.ContainsKey(coFamilyPrefixField) Then
                        Fields.Add(coFamilyPrefixField, Nothing)
                    End If

                    SortingColumns.Add(25)
                    VarInfoOnPosition.Add(25, New VarInfo(coFamilyPrefixField))

                End If

            End If


            Dim Context As QDAPI.Common.Context
            ' Each column is visited once, so adding key i to VarInfoOnPosition or QtyFields
            ' cannot meet an existing key within this loop.
            For i As Integer = 26 To MaxCol

                Context = GetContextOfCol(ExpandedWorksheet, i, True)

                Select Case Context

                    ' CondensedRefs(i) picks the detail field shown in this column. Codes not
                    ' listed here leave the column unmapped.
                    Case QDAPI.Common.Context.Data_Detail_PU

                        Select Case CondensedRefs(i)

                            Case 0

                                Select Case Me.ReportSettings.ReportType

                                    Case clReportSettings.ReportTypes.Minutes

                                        If Not Fields.ContainsKey("LineNumber") Then Fields.Add("LineNumber", Nothing)
                                        VarInfoOnPosition.Add(i, New VarInfo("LineNumber"))

                                    Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract

                                        If Me.ReportSettings.MustReportDetailedrows AndAlso Me.ReportSettings.ReportReferencesInColumnItem Then

                                            If Not Fields.ContainsKey("Reference") Then Fields.Add("Reference", Nothing)
                                            VarInfoOnPosition.Add(i, New VarInfo("Reference"))
                                            AddSortingColumnIfVisible(i)

                                        End If

                                End Select

                            ' Per-unit and text values are registered as sorting columns and
                            ' totals go through AddTotalFieldIfVisible. Quantities go straight
                            ' into QtyFields with no visibility test.
                            Case 4

                                If Not Fields.ContainsKey("CostPerUnit") Then Fields.Add("CostPerUnit", Nothing)
                                VarInfoOnPosition.Add(i, New VarInfo("CostPerUnit"))
                                AddSortingColumnIfVisible(i)

                            Case 5

                                If Not Fields.ContainsKey("TotalCost") Then Fields.Add("TotalCost", Nothing)
                                VarInfoOnPosition.Add(i, New VarInfo("TotalCost"))
                                AddTotalFieldIfVisible(i, "TotalCost")

                            Case 1

                                If Not Fields.ContainsKey("Description") Then Fields.Add("Description", Nothing)
                                VarInfoOnPosition.Add(i, New VarInfo("Description"))
                                AddSortingColumnIfVisible(i)

                                ' Next to the plain Description field, the current level's
                                ' report-language description is requested if one was resolved
                                ' above.
                                If DescriptionFields.ContainsKey(estimate.ProgressStatement) AndAlso Not DescriptionFields(estimate.ProgressStatement) = "" AndAlso Not Fields.ContainsKey(DescriptionFields(estimate.ProgressStatement)) Then
                                    Fields.Add(DescriptionFields(estimate.ProgressStatement), Nothing)
                                End If

                            Case 3

                                If Not Fields.ContainsKey("Quantity") Then Fields.Add("Quantity", Nothing)
                                VarInfoOnPosition.Add(i, New VarInfo("Quantity"))
                                QtyFields.Add(i, "Quantity")

                            Case 7

                                If Not Fields.ContainsKey("LineSellingPricePerUnit") Then Fields.Add("LineSellingPricePerUnit", Nothing)
                                VarInfoOnPosition.Add(i, New VarInfo("LineSellingPricePerUnit"))
                                AddSortingColumnIfVisible(i)

                            Case 8

                                If Not Fields.ContainsKey("LineSellingTotalPrice") Then Fields.Add("LineSellingTotalPrice", Nothing)
                                VarInfoOnPosition.Add(i, New VarInfo("LineSellingTotalPrice"))
                                AddTotalFieldIfVisible(i, "LineSellingTotalPrice")

                            Case 2

                                If Not Fields.ContainsKey("Unit") Then Fields.Add("Unit", Nothing)
                                VarInfoOnPosition.Add(i, New VarInfo("Unit"))
                                AddSortingColumnIfVisible(i)

                                If UnitFields.ContainsKey(estimate.ProgressStatement) AndAlso Not UnitFields(estimate.ProgressStatement) = "" AndAlso Not Fields.ContainsKey(UnitFields(estimate.ProgressStatement)) Then
                                    Fields.Add(UnitFields(estimate.ProgressStatement), Nothing)
                                End If

                            Case 6
                                ' Code 6 keeps the position mapped with an empty field name, so no
                                ' field is requested for it.
                                VarInfoOnPosition.Add(i, New VarInfo(""))

                        End Select

                    Case QDAPI.Common.Context.Data_Detail_WBS

                        ' The row-7 header text is split by the estimate into a base field
                        ' mnemonic and an extension.
                        Dim FieldMnemo As String = Me.estimate.GetFieldMnemonic(Me.ExpandedWorksheet.Cells(7, i).Text)
                        Dim extension As String = Me.estimate.GetExtension(Me.ExpandedWorksheet.Cells(7, i).Text)

                        ' Together the tests below go on only when the extension is non-empty, is
                        ' a key of ExtensionsProgress, and the estimate is a progress statement.
                        ' An empty extension passes this test but stops at the non-empty check, so
                        ' plain WBS detail columns map nothing here.
                        If extension = "" OrElse Me.estimate.IsProgressStatement Then

                            ' progressLevel starts at the current level and is replaced by the
                            ' level the extension belongs to. It chooses which language
                            ' description or unit field goes with this column.
                            Dim progressLevel As Integer = Me.estimate.ProgressStatement

                            If Me.ExtensionsProgress.ContainsKey(extension) Then

                                If Me.ExtensionsProgress.ContainsKey(extension) Then progressLevel = Me.ExtensionsProgress(extension)

                                If extension <> "" Then

                                    ' Each requested name is the base name with the extension
                                    ' appended, so every progress level gets its own field and its
                                    ' own key in Fields.
                                    Select Case FieldMnemo

                                        Case "WBS_Item"

                                            Select Case Me.ReportSettings.ReportType

                                                Case clReportSettings.ReportTypes.Minutes

                                                    If Not Fields.ContainsKey("LineNumber" & extension) Then Fields.Add("LineNumber" & extension, Nothing)
                                                    VarInfoOnPosition.Add(i, New VarInfo("LineNumber" & extension))

                                                Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract

                                                    If Me.ReportSettings.MustReportDetailedrows AndAlso Me.ReportSettings.ReportReferencesInColumnItem Then

                                                        If Not Fields.ContainsKey("Reference" & extension) Then Fields.Add("Reference" & extension, Nothing)
                                                        VarInfoOnPosition.Add(i, New VarInfo("Reference" & extension))
                                                        AddSortingColumnIfVisible(i)

                                                    End If
                                            End Select

                                        Case "WBS_Description"

                                            If Not Fields.ContainsKey("Description" & extension) Then Fields.Add("Description" & extension, Nothing)
                                            VarInfoOnPosition.Add(i, New VarInfo("Description" & extension))
                                            AddSortingColumnIfVisible(i)
                                            ' The language description for the column's own
                                            ' progress level is requested alongside its extended
                                            ' Description field.
                                            If DescriptionFields.ContainsKey(progressLevel) AndAlso Not DescriptionFields(progressLevel) = "" AndAlso Not Fields.ContainsKey(DescriptionFields(progressLevel)) Then
                                                Fields.Add(DescriptionFields(progressLevel), Nothing)
                                            End If


                                        Case "WBS_Unit"

                                            If Not Fields.ContainsKey("Unit" & extension) Then Fields.Add("Unit" & extension, Nothing)
                                            VarInfoOnPosition.Add(i, New VarInfo("Unit" & extension))
                                            AddSortingColumnIfVisible(i)

                                            If UnitFields.ContainsKey(progressLevel) AndAlso Not UnitFields(progressLevel) = "" AndAlso Not Fields.ContainsKey(UnitFields(progressLevel)) Then
                                                Fields.Add(UnitFields(progressLevel), Nothing)
                                            End If

                                        Case "WBS_Quantity"

                                            If Not Fields.ContainsKey("Quantity" & extension) Then Fields.Add("Quantity" & extension, Nothing)
                                            VarInfoOnPosition.Add(i, New VarInfo("Quantity" & extension))
                                            QtyFields.Add(i, "Quantity" & extension)

                                            ' Call-off contracts that ignore the BOQ structure
                                            ' also need the matching per-level
                                            ' WBS_InternalQuantity field. The same rule is
                                            ' repeated for the quantity, cost-total and
                                            ' selling-total columns, and the guard keeps the
                                            ' repeat from adding it twice.
                                            If Me.ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso Me.ReportSettings.ReportIgnoreBOQStructure AndAlso Not Fields.ContainsKey("WBS_InternalQuantity" & extension) Then
                                                Fields.Add("WBS_InternalQuantity" & extension, Nothing)
                                            End If

                                        Case "WBS_CostPerUnit"

                                            If Not Fields.ContainsKey("CostPerUnit" & extension) Then Fields.Add("CostPerUnit" & extension, Nothing)
                                            VarInfoOnPosition.Add(i, New VarInfo("CostPerUnit" & extension))
                                            AddSortingColumnIfVisible(i)

                                        Case "WBS_CostTotal"

                                            If Not Fields.ContainsKey("TotalCost" & extension) Then Fields.Add("TotalCost" & extension, Nothing)
                                            VarInfoOnPosition.Add(i, New VarInfo("TotalCost" & extension))
                                            AddTotalFieldIfVisible(i, "TotalCost" & extension)

                                            If Me.ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso Me.ReportSettings.ReportIgnoreBOQStructure AndAlso Not Fields.ContainsKey("WBS_InternalQuantity" & extension) Then
                                                Fields.Add("WBS_InternalQuantity" & extension, Nothing)
                                            End If

                                        Case "WBS_SellingPriceBeforeCoeffPerUnit"

                                            If Not Fields.ContainsKey("LineSellingPricePerUnit" & extension) Then Fields.Add("LineSellingPricePerUnit" & extension, Nothing)
                                            VarInfoOnPosition.Add(i, New VarInfo("LineSellingPricePerUnit" & extension))
                                            AddSortingColumnIfVisible(i)

                                        Case "WBS_SellingPriceBeforeCoeffTotal"

                                            If Not Fields.ContainsKey("LineSellingTotalPrice" & extension) Then Fields.Add("LineSellingTotalPrice" & extension, Nothing)
                                            VarInfoOnPosition.Add(i, New VarInfo("LineSellingTotalPrice" & extension))
                                            AddTotalFieldIfVisible(i, "LineSellingTotalPrice" & extension)

                                            If Me.ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso Me.ReportSettings.ReportIgnoreBOQStructure AndAlso Not Fields.ContainsKey("WBS_InternalQuantity" & extension) Then
                                                Fields.Add("WBS_InternalQuantity" & extension, Nothing)
                                            End If

                                        Case "WBS_Incidence"

                                            ' Incidence columns keep their position with an empty
                                            ' field name and request nothing.
                                            VarInfoOnPosition.Add(i, New VarInfo(""))

                                    End Select

                                End If

                            End If
                        End If

                    Case QDAPI.Common.Context.Data_UserColumn

                        ' Every user column is recorded in UserCols. A leading underscore gets the
                        ' WBS prefix, so _Extra becomes WBS_Extra.
                        UserCols.Add(i)
                        Dim FieldMnemo As String = Me.ExpandedWorksheet.Cells(7, i).Text
                        If FieldMnemo.StartsWith("_") Then FieldMnemo = "WBS" & FieldMnemo

                        ' A defined user column is requested and classed by its SumType. An
                        ' undefined one requests no field and is classed from header rows 3 and 6:
                        ' Sum in row 3 makes it a total, a C in row 6 makes it a quantity, and
                        ' anything else makes it a sorting column. Its position is mapped in every
                        ' case.
                        If VarColsMinutes.ContainsKey(FieldMnemo) Then
                            If Not Fields.ContainsKey(FieldMnemo) Then Fields.Add(FieldMnemo, Nothing)
                            If VarColsMinutes(FieldMnemo).SumType = QDAPI.ColumnDefiner.ESumType.SumGroup Then
                                AddTotalFieldIfVisible(i, FieldMnemo)
                            Else
                                AddSortingColumnIfVisible(i)
                            End If
                        ElseIf ExpandedWorksheet.Cells(3, i).Text = "Sum" Then
                            AddTotalFieldIfVisible(i, FieldMnemo)
                        ElseIf ExpandedWorksheet.Cells(6, i).Text.Contains("C") Then
                            QtyFields.Add(i, FieldMnemo)
                        Else
                            AddSortingColumnIfVisible(i)
                        End If

                        VarInfoOnPosition.Add(i, New VarInfo(FieldMnemo))

                    Case QDAPI.Common.Context.Data_Detail_Art, QDAPI.Common.Context.Data_TotalColumn

                        Dim FieldMnemo As String = Me.ExpandedWorksheet.Cells(7, i).Text
                        ' Mnemonics containing $ are handled only on progress statements. On other
                        ' estimates such columns are skipped and get no VarInfo.
                        If Not FieldMnemo.Contains("$") OrElse Me.estimate.IsProgressStatement Then

                            Dim FieldMnemoNoExt As String = Me.estimate.GetFieldMnemonic(FieldMnemo)
                            Dim Extension As String = Me.estimate.GetExtension(FieldMnemo)

                            ' When the definition points to a progress field, the lookup name
                            ' becomes that field and the extension is rebuilt from its level with
                            ' - replaced by _, so level -1 gives $_1. FieldMnemo itself keeps the
                            ' header text.
                            If VarColsMinutes.ContainsKey(FieldMnemoNoExt) AndAlso
                                        VarColsMinutes(FieldMnemoNoExt).ProgressField <> "" Then
                                Extension = "$" & VarColsMinutes(FieldMnemoNoExt).ProgressLevel.ToString.Replace("-", "_")
                                FieldMnemoNoExt = VarColsMinutes(FieldMnemoNoExt).ProgressField
                            End If

                            ' Columns whose extension is not a known progress extension are left
                            ' unmapped.
                            If ExtensionsProgress.ContainsKey(Extension) Then
                                ' A U in header row 6 swaps a total field for its per-unit
                                ' counterpart when the estimate knows one, and FieldMnemo is
                                ' rebuilt with the same extension.
                                If ExpandedWorksheet.Cells(6, i).Text.Contains("U") Then
                                    Dim coeffFieldMnemo As String = estimate.GetUnitFieldFromTotalField(FieldMnemoNoExt)
                                    If Not coeffFieldMnemo = "" Then
                                        FieldMnemoNoExt = coeffFieldMnemo
                                        FieldMnemo = FieldMnemoNoExt + Extension
                                    End If
                                End If
                                ' Only fields with a definition go on, and the source table
                                ' decides how the column is mapped.
                                If VarColsMinutes.ContainsKey(FieldMnemoNoExt) Then

                                    If VarColsMinutes(FieldMnemoNoExt).FromWhichTable = QDAPI.FromWhichTableEnum.POSSES Then

                                        ' The period-total fields are added only the first time
                                        ' this mnemonic is requested, because they depend on the
                                        ' definition and not on the column.
                                        If Not Fields.ContainsKey(FieldMnemo) Then
                                            Fields.Add(FieldMnemo, Nothing)
                                            If VarColsMinutes(FieldMnemoNoExt).FormulaOnGroups.Contains("TotalPDCost") Then
                                                Dim FieldMnemotTC As String = VarColsMinutes(FieldMnemoNoExt).SetOfFields + "_TotalCostPeriods"
                                                If Not Fields.ContainsKey(FieldMnemotTC) Then Fields.Add(FieldMnemotTC, Nothing)
                                            End If
                                            If VarColsMinutes(FieldMnemoNoExt).FormulaOnGroups.Contains("TotalPDTime") Then
                                                Dim FieldMnemoTP As String = VarColsMinutes(FieldMnemoNoExt).SetOfFields + "_TotalTimePeriods"
                                                If Not Fields.ContainsKey(FieldMnemoTP) Then Fields.Add(FieldMnemoTP, Nothing)
                                            End If
                                        End If
                                        ' Row 8 must hold a value that CInt can convert, or this
                                        ' line throws InvalidCastException.
                                        VarInfoOnPosition.Add(i, New VarInfo(FieldMnemo, CInt(Me.ExpandedWorksheet.Cells(8, i).Value)))

                                    Else

                                        ' Header rows 8 and 9 give a multiplier and a condition.
                                        ' Commas in the condition become |, so the condition adds
                                        ' no separators to the comma-joined key built below.
                                        Dim Multipli As String = Me.ExpandedWorksheet.Cells(8, i).Text
                                        Dim Condition As String = Me.ExpandedWorksheet.Cells(9, i).Text.Replace(",", "|")

                                        ' With a multiplier on a Minutes, Field or ExpandedField
                                        ' column, the request is a composite key. For column 30,
                                        ' mnemonic Hours, multiplier 2 and condition A,B, the key
                                        ' is Col_30,Hours,2,A|B. The column index makes the key
                                        ' unique, so no ContainsKey test is needed, and the column
                                        ' gets no total, quantity or sorting entry.
                                        If Multipli <> "" AndAlso
                                                    (ExpandedWorksheet.Cells(0, i).Text = "Minutes" OrElse ExpandedWorksheet.Cells(0, i).Text = "Field" OrElse
                                                    ExpandedWorksheet.Cells(0, i).Text = "ExpandedField") Then
                                            Fields.Add("Col_" & i & "," & FieldMnemo & "," & Multipli & "," & Condition, Nothing)
                                        Else
                                            If Not Fields.ContainsKey(FieldMnemo) Then Fields.Add(FieldMnemo, Nothing)

                                            ' Sum-group fields become totals. Otherwise the base
                                            ' name Quantity or a C in header row 6 makes a
                                            ' quantity column, and anything else becomes a sorting
                                            ' column.
                                            If VarColsMinutes(FieldMnemoNoExt).SumType = QDAPI.ColumnDefiner.ESumType.SumGroup Then
                                                AddTotalFieldIfVisible(i, FieldMnemo)
                                            Else
                                                If FieldMnemoNoExt = "Quantity" OrElse ExpandedWorksheet.Cells(6, i).Text.Contains("C") Then
                                                    QtyFields.Add(i, FieldMnemo)
                                                Else
                                                    AddSortingColumnIfVisible(i)
                                                End If
                                            End If

                                            Dim unitField As String = ""
                                            Dim descriptionField As String = ""

                                            ' Only the exact names Unit and Description pull in
                                            ' the current level's language field; names carrying
                                            ' an extension do not.
                                            If UnitFields.ContainsKey(estimate.ProgressStatement) Then unitField = UnitFields(estimate.ProgressStatement)
                                            If DescriptionFields.ContainsKey(estimate.ProgressStatement) Then descriptionField = DescriptionFields(estimate.ProgressStatement)

                                            If FieldMnemo = "Unit" AndAlso unitField <> "" AndAlso
                                                Not Fields.ContainsKey(unitField) Then
                                                Fields.Add(unitField, Nothing)
                                            End If
                                            If FieldMnemo = "Description" AndAlso descriptionField <> "" AndAlso
                                                Not Fields.ContainsKey(descriptionField) Then
                                                Fields.Add(descriptionField, Nothing)
                                            End If

                                            ' Any field that the definition requires to be fetched
                                            ' alongside is requested too, unless the name is
                                            ' empty.
                                            Dim takeIn = estimate.GetTakeForcedField(VarColsMinutes(FieldMnemoNoExt))
                                            If Not takeIn = "" AndAlso Not Fields.ContainsKey(takeIn) Then
                                                Fields.Add(takeIn, Nothing)
                                            End If
                                        End If

                                        ' Non-POSSES columns are mapped without the row-8 number,
                                        ' whichever request form was used above.
                                        VarInfoOnPosition.Add(i, New VarInfo(FieldMnemo))

                                    End If
                                End If
                            End If
                        End If

                End Select

            Next

            ' TotalFieldsIncludingQty is a new copy of TotalFields plus every quantity column.
            ' Dictionary.Add throws ArgumentException if a column is in both.
            TotalFieldsIncludingQty = New Dictionary(Of Integer, String)(TotalFields)
            For Each ColId As Integer In QtyFields.Keys
                TotalFieldsIncludingQty.Add(ColId, QtyFields(ColId))
            Next

            ' Per-column language settings are applied after the scan so they take precedence.
            ' Each listed column is remapped to DESCRIPTION_ plus its own language code, with the
            ' level's extension added for non-current levels. The definition test uses the name
            ' before the extension is appended, and an undefined name leaves the column mapped to
            ' an empty field.
            For Each KeyId As Integer In ColumnDescLanguagesProgress.Keys
                For Each ColId As Integer In ColumnDescLanguagesProgress(KeyId).Keys
                    Dim descriptionField As String = "Description".ToUpper + "_" + ColumnDescLanguagesProgress(KeyId)(ColId).Replace("-", "_")
                    If VarColsMinutes.ContainsKey(descriptionField) Then
                        If Not KeyId = estimate.ProgressStatement AndAlso ProgressExtensions.ContainsKey(KeyId) Then descriptionField &= ProgressExtensions(KeyId)
                        If Not Fields.ContainsKey(descriptionField) Then Fields.Add(descriptionField, Nothing)
                    Else
                        descriptionField = ""
                    End If
                    ' A column already mapped by the scan is overwritten. A column not yet mapped
                    ' is added and registered for sorting.
                    If VarInfoOnPosition.ContainsKey(ColId) Then

                        VarInfoOnPosition(ColId) = New VarInfo(descriptionField)

                    Else

                        VarInfoOnPosition.Add(ColId, New VarInfo(descriptionField))
                        AddSortingColumnIfVisible(ColId)

                    End If
                Next
            Next

            ' The same override is applied to unit columns with UNIT_ names. It runs after the
            ' descriptions, so a column listed in both ends up mapped to its unit field.
            For Each KeyId As Integer In ColumnUnitLanguagesProgress.Keys
                For Each ColId As Integer In ColumnUnitLanguagesProgress(KeyId).Keys
                    Dim unitField As String = "Unit".ToUpper + "_" + ColumnUnitLanguagesProgress(KeyId)(ColId).Replace("-", "_")
                    If VarColsMinutes.ContainsKey(unitField) Then
                        If Not KeyId = estimate.ProgressStatement AndAlso ProgressExtensions.ContainsKey(KeyId) Then unitField &= ProgressExtensions(KeyId)
                        If Not Fields.ContainsKey(unitField) Then Fields.Add(unitField, Nothing)
                    Else
                        unitField = ""
                    End If
                    If VarInfoOnPosition.ContainsKey(ColId) Then

                        VarInfoOnPosition(ColId) = New VarInfo(unitField)

                    Else

                        VarInfoOnPosition.Add(ColId, New VarInfo(unitField))
                        AddSortingColumnIfVisible(ColId)

                    End If
                Next
            Next

            ' The unextended internal quantity field is added for call-off contracts that ignore
            ' the BOQ structure, whether or not any column asked for it.
            If Me.ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso Me.ReportSettings.ReportIgnoreBOQStructure AndAlso Not Fields.ContainsKey("WBS_InternalQuantity") Then
                Fields.Add("WBS_InternalQuantity", Nothing)
            End If

            ' These fields are requested unconditionally, whatever columns are shown. The guards
            ' keep Add from throwing when the scan already added them.
            If Not Fields.ContainsKey("SetVisibility") Then Fields.Add("SetVisibility", Nothing)
            If Not Fields.ContainsKey("SetDepth") Then Fields.Add("SetDepth", Nothing)
            If Not Fields.ContainsKey("IsGroupHeader") Then Fields.Add("IsGroupHeader", Nothing)
            If Not Fields.ContainsKey("ReferenceToInternalArticle") Then Fields.Add("ReferenceToInternalArticle", Nothing)
            If Not Fields.ContainsKey("LineNumber") Then Fields.Add("LineNumber", Nothing)
            If Not Fields.ContainsKey("Quantity") Then Fields.Add("Quantity", Nothing)
            If Not Fields.ContainsKey("FreeField") Then Fields.Add("FreeField", Nothing)

            ' Collapsed-group calculation is prepared only for detailed WBS or call-off reports
            ' and for minutes, and only when group contents are not reported or group detail
            ' prices are hidden. It runs last because it receives the finished Fields set.
            If (Me.ReportSettings.ReportTypeIsWBSOrCoC AndAlso Me.ReportSettings.MustReportDetailedrows) OrElse Me.ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
                If Not Me.ReportSettings.ReportGroupsContents OrElse Me.ReportSettings.ReportHideGroupDetailPrices Then
                    Me.estimate.InitializeCalcForCollapsedGroups(Me.Fields)
                End If
            End If

        End Sub

    End Class
End Namespace
