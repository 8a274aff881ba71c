' Builds the BOQ's column lookup tables from header rows of the expanded worksheet, then uses them
' to shape headers, picklists and column searches. Row 0 marks user columns with "User", row 1
' holds each column's numeric ref, row 6 a mnemonic, row 7 the field name and row 8 flags.
' FillColumnTables fills the shared state used by the other methods: CondensedRefs, ColumnRefs,
' MaxCol, the special-column indexes and the language maps. It should run first, and it ends by
' building the validation lists and the minutes priority table. FillColumnHeaders,
' CreateValidationList and InitWBSMinutesPrioTable later read that state, mostly over columns 26
' to MaxCol.
Imports LorsaTro.Common
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports LorsaTro.WorkbookView
Imports GemBox.Spreadsheet
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports QDAPI
Imports QDAPI.Common
Imports System.Math
Imports System.Collections.Generic
Imports System.Windows.Forms.Application
Imports System.Windows.Forms.Control
Imports QDV
Imports System.Linq
Imports LorsaTro.Common.CommonUtility
Imports System.Data.Common
Imports System.ComponentModel
Imports System.Xml
Imports QDAPI.Estimate
Imports Ixdaza
Imports Ixdaza.CommonApi
Imports LorsaTro.Data
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Data
Imports System.Data.SQLite

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

    ''' <summary>
    ''' Ensures there is a condensed column and expanded column for every ref number that has more than one number
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub FillColumnTables() Implements ISpecialCommands.FillColumnTables

        ' rn keeps the column's ref number from row 1, or -1 when that cell is not numeric.
        Dim rn As Integer
        Dim UserField As Integer

        ' Every table is rebuilt on each call; -1 means the matching special column was not found
        ' in the header.
        CondensedRefs = New SortedList(Of Integer, Integer)
        ColumnRefs = New Dictionary(Of Integer, Integer)
        ColumnOwner = -1
        ColumnGuid = -1
        ColumnMergingDate = -1
        ColumnMergingVersion = -1
        ColumnSourceFile = -1
        ColumnDocument = -1
        ColumnHasWBSVariables = -1
        ColumnVariablesWorkbook = -1
        ColumnWorkbook = -1
        ColumnQuantityForEvaluation = -1

        ColumnDescLanguages.Clear()
        ColumnUnitLanguages.Clear()
        ColumnReturnQtyProgress = -1
        ColumnReturnQtyEstimate = -1

        ' Scans all 256 column indexes but skips column 25, so that column never gets a ref or a
        ' context.
        For UserField = 0 To 255

            If UserField <> 25 Then

                rn = -1
                ' ColumnRefs maps a ref number to its column index; Dictionary.Add throws if two
                ' columns carry the same ref.
                If IsNumeric(ExpandedWorksheet.Cells(1, UserField).Value) Then
                    rn = CInt(ExpandedWorksheet.Cells(1, UserField).Value)
                    ColumnRefs.Add(rn, UserField)
                    MaxColRef = Math.Max(MaxColRef, rn)
                End If

                ' Each recognized context moves MaxCol to this column, so MaxCol ends at the last
                ' recognized column before the scan stops.
                Select Case GetContextOfCol(UserField, False)

                    Case Common.Context.Boq_Condensed
                        ' CondensedRefs is keyed by column index and holds the ref, -1 when row 1
                        ' is not numeric; FillColumnHeaders reads it the same way.
                        CondensedRefs.Add(UserField, rn)
                        ' Refs 0 to 3 and 6 to 8 pick out the fixed condensed columns; any other
                        ' ref is only recorded in CondensedRefs.
                        Select Case rn
                            Case 0 : ColumnItem = UserField
                            Case 1 : ColumnDesc = UserField
                            Case 2 : ColumnUnit = UserField
                            Case 3 : ColumnQty = UserField
                            Case 6 : ColumnIncidence = UserField
                            Case 7 : ColumnSellingPriceBeforeCoeffPerUnit = UserField
                            Case 8 : ColumnSellingPriceBeforeCoeffTotal = UserField
                        End Select

                        MaxCol = UserField

                    Case Common.Context.ExtensionsInBoq : MaxCol = UserField

                    Case Common.Context.Extension_B

                        'Find out the special columns

                        Select Case ExpandedWorksheet.Cells(7, UserField).Text
                            ' Row 7 names these reserved columns; if two columns share a name, the
                            ' later one overwrites the stored index.
                            Case "_MergingDate" : ColumnMergingDate = UserField
                            Case "_MergingVersion" : ColumnMergingVersion = UserField
                            Case "_SourceFile" : ColumnSourceFile = UserField
                            Case "_Owner" : ColumnOwner = UserField
                            Case "_MergeId" : ColumnGuid = UserField
                            Case "_Document" : ColumnDocument = UserField
                            Case "_HasWBSVariables" : ColumnHasWBSVariables = UserField
                            Case "_VariablesWorkbook" : ColumnVariablesWorkbook = UserField
                            Case "_Workbook" : ColumnWorkbook = UserField
                            Case "QUANTITY_FOR_EVALUATION_WBS" : ColumnQuantityForEvaluation = UserField
                            Case Else

                                Dim languageCode As String = ""

                                'Handle special column for volumes and eventually needed other special ones

                                Select Case frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, UserField).Text, languageCode)
                                    Case frmSpecialColumn.SpecialColumnType.Description
                                        ColumnDescLanguages.Add( _
                                            UserField, _
                                            languageCode _
                                        )
                                    Case frmSpecialColumn.SpecialColumnType.Unit
                                        ColumnUnitLanguages.Add( _
                                            UserField, _
                                            languageCode _
                                        )
                                    Case Else
                                        'Dans ce cas on teste le mnémonic pour la ligne A 
                                        If Me.ExpandedWorksheet.Cells(6, UserField).Text.Contains("Q") AndAlso Me.ColumnReturnQtyProgress = -1 Then
                                            ColumnReturnQtyProgress = UserField
                                        End If
                                        If Me.ExpandedWorksheet.Cells(6, UserField).Text.Contains("Z") AndAlso Me.ColumnReturnQtyEstimate = -1 Then
                                            ColumnReturnQtyEstimate = UserField
                                        End If
                                End Select

                        End Select

                        MaxCol = UserField

                    Case Common.Context.Extension_A
                        MaxCol = UserField
                    Case Else
                        ' Below 26 an unrecognized column is simply passed over, but at 26 or
                        ' beyond it is taken as the end of the header and stops the scan.
                        If UserField >= 26 Then
                            Exit For
                        End If
                End Select

            End If

        Next

        'Incorporate validation lists in columns defined as "structured lists"

        CreateValidationList()

        ' This must follow the scan because it walks columns 26 to MaxCol and reads MinutesFields
        ' by row 7 names.
        InitWBSMinutesPrioTable()

    End Sub

    ''' <summary>
    ''' Copies the header from columns in expanded to columns in condensed and hides unwanted ones
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub FillColumnHeaders() Implements ISpecialCommands.FillColumnHeaders

        Dim UserField As Integer
        Dim RowProperties As RowInfo

        '*******************
        'Unprotect the bOQ
        '*******************

        frmEstimate.UnprotectBOQ()

        ' TotalHeaderRow from RowProperties is the row that receives the grand-total links; the
        ' two rows below it receive VAT formulas or are cleared.
        RowProperties = GetRowsInfo()

        ConformCondensedHeaderToExpandedHeader()

        ' Key is the column index and UserField the ref stored for it, so the Select below chooses
        ' by ref, not by column position.
        For Each Key As Integer In Me.CondensedRefs.Keys

            UserField = Me.CondensedRefs.Item(Key)

            If CondensedGrandTotalCols.Contains(UserField) Then

                ' Links the total header cell to row 3 of Condensed_BOQ at the column whose
                ' letters come from the ref number.
                Me.DetailedValues.SetFormula(RowProperties.TotalHeaderRow, Key, "=Condensed_BOQ!$" & GetColumnAsLetters(UserField) & "$3")

                ' Field  can be extract from BOQ

                Select Case UserField
                    ' Ref 1 is left as it is; refs 2, 3, 6 and 7 are unlocked so the user can
                    ' still edit them once the sheet is protected again.
                    Case 1
                    Case 2, 3, 6, 7
                        Me.ExpandedWorksheet.Cells(RowProperties.TotalHeaderRow, Key).Locked = False
                    Case 8, 16

                        ' Cells are zero-based while the A1 text uses one-based rows, so row T+1
                        ' refers to the total header row T. A total of 1000 with VATRate 0.2 shows
                        ' 200 here, and the next formula adds rows T and T+1 to give 1200.
                        Me.DetailedValues.SetFormula( _
                            RowProperties.TotalHeaderRow + 1, _
                            Key, _
                            "=" & GetColumnAsLetters(Key) & (RowProperties.TotalHeaderRow + 1).ToString & "*VATRate" _
                        )

                        Me.DetailedValues.SetFormula( _
                            RowProperties.TotalHeaderRow + 2, _
                            Key, _
                            "=" & GetColumnAsLetters(Key) & (RowProperties.TotalHeaderRow + 1).ToString & "+" & GetColumnAsLetters(Key) & (RowProperties.TotalHeaderRow + 2).ToString _
                        )

                    Case Else

                        ' For every other grand-total ref, the two rows below the total header are
                        ' cleared, so they hold no leftover VAT formulas.
                        Me.ExpandedWorksheet.Cells(RowProperties.TotalHeaderRow + 1, Key, RowProperties.TotalHeaderRow + 2, Key).ClearContents()

                End Select

            End If

        Next

        '***************************************************************

        HideColumnsBasedOnProfileAndSettings()

        '******************************************************
        'Make the row containing references non modifiable
        '******************************************************

        ExpandedWorksheet.Cells(10, 0, 11, 0).EntireRow.Locked = True

        '************************************
        'Align to left labels in blue header
        '************************************

        ExpandedWorksheet.Cells(10, 26, 11, MaxCol).HorizontalAlignment = HAlign.Left

        '*************************
        'Create the validation list
        '*************************

        CreateValidationList()

        '********************************************
        'Set the tab color according to the category
        '********************************************

        SetHeaderBackgroundColor()

        '********************************************
        'Reapply conditional formatting
        '********************************************

        ApplyConditionalFormatting(Nothing)

        AdaptDisplayReference()

        'At the end of the function, protect again the BOQ

        frmEstimate.ProtectBOQ()

    End Sub

    ''' <summary>
    ''' Returns the structured list setup for the first overhead sheet whose IV4 cell equals
    ''' ColumnID and whose IV3 is not "TEMPLATE". It returns Nothing when no such sheet exists, and
    ''' ListBox values other than 2 to 5 leave ShowWhat at its default.
    ''' </summary>
    Private Function GetStructuredListInfo(ColumnID As String, ListBox As Integer) As MyWorkbookView.StructuredListInfo

        Dim StructuredListInfo As MyWorkbookView.StructuredListInfo
        Dim OverheadWorkbook As SpreadsheetGear.IWorkbook

        OverheadWorkbook = estimate.GetOverheadWorkbook()

        For Each sh As SpreadsheetGear.IWorksheet In OverheadWorkbook.Worksheets

            If sh.Cells("IV4").Text = ColumnID Then

                If sh.Cells("IV3").Text <> "TEMPLATE" Then
                    'Create the StructuredListInfo object without the allowed child values

                    StructuredListInfo = New MyWorkbookView.StructuredListInfo() With {.OverheadSheet = sh}

                    Select Case ListBox
                        Case 2 : StructuredListInfo.ShowWhat = StructuredListBox.DataShapeInList.KindsAndIDsAndParentIDs
                        Case 3 : StructuredListInfo.ShowWhat = StructuredListBox.DataShapeInList.KindsAndParentIDs
                        Case 4 : StructuredListInfo.ShowWhat = StructuredListBox.DataShapeInList.IDsAndKinds
                        Case 5 : StructuredListInfo.ShowWhat = StructuredListBox.DataShapeInList.KindsAndIDs
                    End Select

                    Dim ParentInfo As QDAPI.Estimate.ParentListInfo
                    Dim ParentColumnID As String

                    ParentInfo = estimate.GetParentListInfo(ColumnID)
                    ParentColumnID = ParentInfo.ParentColumnID

                    ' The parent link is filled only when a user column in 26 to MaxCol has the
                    ' parent ID in row 7; otherwise the info is returned without parent data.
                    If ParentColumnID <> "" Then

                        'If there is a parent list, we have to find in which column it is located

                        For Column As Integer = 26 To MaxCol

                            If ExpandedWorksheet.Cells(0, Column).Text = "User" Then
                                If ExpandedWorksheet.Cells(7, Column).Text = ParentColumnID Then

                                    StructuredListInfo.AllowedChildValues = ParentInfo.AllowedChildValues
                                    StructuredListInfo.ParentColumn = Column
                                    StructuredListInfo.ParentColumnID = ParentColumnID
                                    StructuredListInfo.ChildColumnID = ColumnID

                                    Exit For

                                End If
                            End If

                        Next

                    End If

                    Return StructuredListInfo
                End If

            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Creates a validation lists for certain columns
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateValidationList()

        ' Both tables are keyed by column index; SortedList.Add throws if the same column is added
        ' twice.
        Dim ValidationListInfos As New SortedList(Of Integer, List(Of String)), ValidationListInfo As List(Of String)
        Dim StructuredListInfos As New SortedList(Of Integer, MyWorkbookView.StructuredListInfo)
        Dim UserField As Integer

        ' Lists are built only while tab 1 is active; on any other tab both tables stay empty, so
        ' the view's lists are cleared at the end.
        If wbView.ActiveTabIndex = 1 Then


            ' Specific columns

            If ColumnOwner <> -1 Then


                ValidationListInfo = estimate.GetUserNames()

                ' The owner column offers the estimate's user names; the assignment to wbView just
                ' below is later replaced by the full set of lists.
                ValidationListInfos.Add(ColumnOwner, ValidationListInfo)


                'Add the list to the page

                wbView.ValidationList = MelneRia.MyWorkbookView.ConvertToValidationListInfos(ValidationListInfos)

            End If


            'Assign validation lists to user columns that are configured to accept lists only

            For UserField = 26 To MaxCol

                ' A column gets a list only when row 0 reads "User", row 8 contains "C" and its
                ' row 7 name is a key of MinutesFields.
                If ExpandedWorksheet.Cells(0, UserField).Text = "User" Then

                    'If the column is sortable we add the validation list to the decimal and globals

                    If ExpandedWorksheet.Cells(8, UserField).Text.Contains("C") Then

                        Dim FieldNameInExpanded As String = ExpandedWorksheet.Cells(7, UserField).Text

                        If MinutesFields.ContainsKey(FieldNameInExpanded) Then

                            Dim FieldDef As ColumnDefiner = MinutesFields(FieldNameInExpanded)

                            'Simple picklist

                            If FieldDef.ListBox = ListBoxType.Clb And FieldDef.ListBoxData <> "" Then

                                ' ListBoxData is split on "|", so "A|B|C" gives three items;
                                ' numbers are converted to the global format, units are adapted,
                                ' and a blank goes first so a cell can be emptied.
                                ValidationListInfo = FieldDef.ListBoxData.Split("|"c).ToList()

                                If FieldDef.FieldFormat = Ixdaza.CommonApi.FieldFormat.Number Then

                                    QDAPI.clGlobalization.FormatNumbersFromListToGlobal(ValidationListInfo)

                                End If

                                QDAPI.Common.AdaptListWithUnits(ValidationListInfo)

                                If ValidationListInfo.Contains("") = False Then
                                    ValidationListInfo.Insert(0, "")
                                End If
                                ValidationListInfos.Add(UserField, ValidationListInfo)

                            End If

                            ' Structured picklists

                            ValidationListInfo = Nothing

                            ' Structured columns get their kinds from the estimate; the blank is
                            ' appended and then sorted to the front, and the column's
                            ' StructuredListInfo is recorded, possibly Nothing.
                            Select Case FieldDef.ListBox

                                Case ListBoxType.StructuredListKindsAndId
                                    ValidationListInfo = estimate.GetListBoxKinds(FieldDef.ColumnId, EKinds.All)

                                Case ListBoxType.StructuredListKindsParentId
                                    ValidationListInfo = estimate.GetListBoxKinds(FieldDef.ColumnId, EKinds.UsedByParentID)

                                Case ListBoxType.StructuredListIdAndKinds, ListBoxType.StructuredListKindsId
                                    ValidationListInfo = estimate.GetListBoxKinds(FieldDef.ColumnId, EKinds.UsedByID)

                            End Select

                            If Not ValidationListInfo Is Nothing Then

                                If ValidationListInfo.Contains("") = False Then
                                    ValidationListInfo.Add("")
                                End If

                                ValidationListInfo.Sort()
                                ValidationListInfos.Add(UserField, ValidationListInfo)


                                StructuredListInfos.Add(UserField, GetStructuredListInfo(FieldNameInExpanded, FieldDef.ListBox))

                            End If

                            'Specifically for the gantt task

                            If FieldNameInExpanded = "TaskInGantt" Then
                                ' The Gantt picklist is offered only when the Gantt is writeable;
                                ' tasks are keyed by TextInGantt, and only the first task with
                                ' each text is kept, so repeated labels appear once.
                                If estimate.GanttFeature = EGantt.emGanttImportedWriteable OrElse estimate.GanttFeature = EGantt.emGanttCreatedWriteable Then

                                    GanttTaskInfo = estimate.GetAllGanttTaskInfo(True, False, False)

                                    GanttTaskInfo2 = New Dictionary(Of String, QDAPI.Estimate.GanttInfo)
                                    For Each gti As QDAPI.Estimate.GanttInfo In GanttTaskInfo.Values
                                        If GanttTaskInfo2.ContainsKey(gti.TextInGantt) = False Then
                                            GanttTaskInfo2.Add(gti.TextInGantt, gti)
                                        End If
                                    Next
                                    Dim ValidationList2 As List(Of String) = GanttTaskInfo2.Keys.ToList()
                                    If ValidationList2.Contains("") = False Then
                                        ValidationList2.Add("")
                                    End If
                                    ValidationList2.Sort()

                                    ValidationListInfos.Add(UserField, ValidationList2)

                                End If
                            End If


                            ' Gestion des informations relative aux date

                            If FieldDef.FieldFormat = Ixdaza.CommonApi.FieldFormat.Date Then

                                ' Date columns get their number format across the whole column
                                ' except the free area, with protection lifted only around this
                                ' write.
                                Dim WholeColumn As SpreadsheetGear.IRange = GetValidRange(ValidRangeType.AllExceptFreeArea, ExpandedWorksheet.Cells(0, UserField).EntireColumn)

                                Me.frmEstimate.UnprotectBOQ()

                                WholeColumn.NumberFormat = clGlobalization.FormatNumberToGlobal(FieldDef.FieldFormat, FieldDef.NumberFormat)

                                Me.frmEstimate.ProtectBOQ()


                            End If

                        End If

                    End If

                End If

            Next

        End If

        ' When no list was collected, Nothing is assigned so the view shows no picklist at all.
        If ValidationListInfos.Count > 0 Then

            'Add the list to the pag
            wbView.ValidationList = MelneRia.MyWorkbookView.ConvertToValidationListInfos(ValidationListInfos)

        Else
            wbView.ValidationList = Nothing
        End If

        If StructuredListInfos.Count > 0 Then

            wbView.StructuredList = StructuredListInfos

        Else

            wbView.StructuredList = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Looks up the worksheet header to find out which column contains the description of the item
    ''' </summary>
    ''' <param name="AlwaysFromExpanded"></param>
    ''' <returns>A column number to be used for the tree</returns>
    ''' <remarks></remarks>
    Friend Function GetColWithDescriptionForTree(Optional AlwaysFromExpanded As Boolean = False) As Integer

        ' When the main description column is visible, only language columns to its left may be
        ' used instead of it.
        Dim UseCondensed As Boolean

        'On peut utiliser la colonne description de la boq produite que s'il s'agit de celle qui suit dans l'onglet Condensed_BOQ

        UseCondensed = Not ExpandedWorksheet.Cells(0, ColumnDesc).EntireColumn.Hidden

        'We look for the first visible language column before the main description column

        For Each cld As Integer In ColumnDescLanguages.Keys

            ' With ColumnDesc 30 and language columns 28 (hidden), 29 (visible) and 31, the result
            ' is 29. If 29 were hidden, the loop would stop at 31 and fall through.
            If cld < ColumnDesc OrElse UseCondensed = False Then

                If ExpandedWorksheet.Cells(0, cld).EntireColumn.Hidden = False Then

                    Return cld

                End If

            Else

                Exit For

            End If

        Next

        ' Falls back to ColumnDesc when AlwaysFromExpanded is set, otherwise to 1.
        Return If((AlwaysFromExpanded = True), ColumnDesc, 1)

    End Function

    ''' <summary>
    ''' Moves the selection to the latest column of the extensions
    ''' </summary>
    ''' <returns>True if the end of the list could be reached</returns>
    ''' <remarks></remarks>
    Private Function SelectLatestColumn() As Boolean

        Dim ColIndex As Integer

        ' Finds the first column from 26 on whose row 0 is blank and selects the column before it.
        ' For example, a blank at 40 selects 39, and a blank at 26 selects 25.
        For ColIndex = 26 To 255
            If ExpandedWorksheet.Cells(0, ColIndex).Text.Trim = "" Then
                ' Returns False without selecting when the previous column is 254 or more, and
                ' also returns False when no blank column is found.
                If ColIndex - 1 < 254 Then
                    ExpandedWorksheet.Range(0, ColIndex - 1).EntireColumn.Select()
                    Return True
                Else
                    Return False
                End If

            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Maps each Extension_B column of a priority field to the task indexes that already hold data
    ''' for it at minutes level.
    ''' </summary>
    Private Sub InitWBSMinutesPrioTable()

        WBSMinutesPrio.Clear()

        For ColIndex As Integer = 26 To MaxCol

            Select Case GetContextOfCol(ColIndex, False)

                Case Context.Extension_B

                    If MinutesFields.ContainsKey(ExpandedWorksheet.Cells(7, ColIndex).Text) Then

                        Dim cld As ColumnDefiner

                        cld = MinutesFields.Item(ExpandedWorksheet.Cells(7, ColIndex).Text)

                        'If it is a measurement field or it is gantt task add it to the contextual menu pour être prioritaire

                        If (cld.AllowEntryDef And 16) <> 0 OrElse cld.ColumnId = "TaskInGantt" AndAlso estimate.GanttFeature = EGantt.emGanttCreatedWriteable Then

                            WBSMinutesPrio.Add(ColIndex, GetHexIndicesUsedAtMinutesLevel(cld.ColumnId))

                        End If

                    End If

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Returns the distinct TaskIndex values of Minutes rows in the current progress statement that
    ''' have data for the column. The Gantt table is used for TaskInGantt; otherwise extended data
    ''' is filtered by ColumnID, with values passed as parameters.
    ''' </summary>
    Private Function GetHexIndicesUsedAtMinutesLevel(ColumnID As String) As List(Of String)

        Dim ResultSet As New List(Of String)
        Dim SQLiteCommand1 As New SQLiteCommand("", estimate.EstimateConnection)
        Dim SQLiteDataAdapter1 As New SQLiteDataAdapter(SQLiteCommand1)

        If ColumnID = "TaskInGantt" Then
            SQLiteCommand1.CommandText = "Select distinct m.TaskIndex From Minutes m Inner Join DataMinutesGantt d ON m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = @ProgressStatement"
            SQLiteCommand1.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        Else
            SQLiteCommand1.CommandText = "Select distinct m.TaskIndex From Minutes m Inner Join DataMinutesExtended d ON m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = @ProgressStatement AND d.ColumnID = @ColumnID"
            SQLiteCommand1.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
            SQLiteCommand1.Parameters.AddWithValue("@ColumnID", ColumnID)
        End If


        Dim DataTable1 As New DataTable
        ' Fill opens the estimate connection if it is closed and closes it again afterwards; an
        ' open connection is left open.
        SQLiteDataAdapter1.Fill(DataTable1)

        For Each dr As DataRow In DataTable1.Rows

            ResultSet.Add(CStr(dr(0)))

        Next

        SQLiteDataAdapter1.Dispose()
        SQLiteCommand1.Dispose()

        Return ResultSet

    End Function

    ''' <summary>
    ''' Returns the ref nr (Expanded row 1) of a column
    ''' </summary>
    ''' <param name="Column">The column index</param>
    ''' <returns>The ref nr of the column</returns>
    ''' <remarks></remarks>
    Private Function GetColumnNumericIdInExpanded(Column As Integer) As Integer

        ' Returns -1 when row 1 is empty or its value cannot be converted, because the exception
        ' is swallowed.
        Dim NumericId As Integer = -1

        Try
            Dim CellValue As Object = ExpandedWorksheet.Cells(1, Column).Value
            If Not CellValue Is Nothing Then
                NumericId = CInt(CellValue)
            End If

        Catch ex As Exception

        End Try

        Return NumericId

    End Function

    ''' <summary>
    ''' An unknown mnemonic yields -1; otherwise the search uses the field's numeric ID and the
    ''' field object already found.
    ''' </summary>
    Private Function GetColumnForFieldInExpanded(fieldMnemonic As String, columnMustExistInExpanded As Boolean) As Integer

        Dim wf As WbsField

        wf = WbsFieldsRepository.GetFieldByMnemonic(fieldMnemonic)

        If wf Is Nothing Then
            Return -1
        Else
            Return GetColumnForFieldInExpanded(wf.NumericID, wf, columnMustExistInExpanded)
        End If


    End Function

    Private Function GetColumnForFieldInExpanded(fieldNumericID As Integer, columnMustExistInExpanded As Boolean) As Integer
        Return GetColumnForFieldInExpanded(fieldNumericID, Nothing, columnMustExistInExpanded)
    End Function

    ''' <summary>
    ''' A breakdown master field is replaced by its breakdown fields in the search, and the first
    ''' column from 26 to 255 whose row 1 ref is in the list wins.
    ''' </summary>
    Private Function GetColumnForFieldInExpanded(fieldNumericID As Integer, field As WbsField, columnMustExistInExpanded As Boolean) As Integer

        Dim FieldsToSearch As List(Of Integer)

        FieldsToSearch = New List(Of Integer)

        FieldsToSearch.Add(fieldNumericID)

        If field Is Nothing Then
            field = WbsFieldsRepository.GetField(fieldNumericID)
        End If

        If Not field Is Nothing AndAlso field.IsMulticolumnBreakdownMasterField Then

            ' Si le champs recherché est un masterfield alors on recherche tous les champs de l'éclatement

            FieldsToSearch.Clear()

            For Each bk As WbsField In field.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues
                FieldsToSearch.Add(bk.NumericID)
            Next

        End If

        For ColIndex As Integer = 26 To 255
            If IsNumeric(ExpandedWorksheet.Cells(1, ColIndex).Value) Then
                If FieldsToSearch.Contains(CInt(ExpandedWorksheet.Cells(1, ColIndex).Value)) Then
                    Return ColIndex
                End If
            End If
        Next

        'If there must exist a column in the expanded boq to contain the info then no column is foung

        ' On renvoie la première position de colonne (c'est la colonne qui a la plus petite position dans la structure de colonne) si nécessaire

        If columnMustExistInExpanded = False AndAlso Not field Is Nothing Then

            'On cherche la SCD avec la position la plus petite

            If field.IsMulticolumnBreakdownMasterField Then
                Return field.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.Min(Function(fld) fld.Formatting.ColumnPosition)
            Else
                Return field.Formatting.ColumnPosition
            End If

        Else
            Return -1

        End If

    End Function

    ''' <summary>
    ''' Supprime toutes les cellules fusionnées de la boq
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub UnMergeHeader() Implements ISpecialCommands.UnMergeHeader

        'Supprime toutes les fusions de cellules de la ligne d'en-tête
        Dim col As Integer, colLast As Integer
        Dim row As Integer, rowLast As Integer

        ' Each row 10 header cell's merge area is inspected. A horizontal merge over 30 to 32 is
        ' unmerged and then FillRight copies column 30's label into 31 and 32; a vertical merge is
        ' only unmerged.
        For iCol As Integer = 26 To MaxCol

            col = Me.ExpandedWorksheet.Cells(10, iCol).MergeArea.Column

            colLast = CInt(col + Me.ExpandedWorksheet.Cells(10, iCol).MergeArea.ColumnCount - 1)

            row = Me.ExpandedWorksheet.Cells(10, iCol).MergeArea.Row

            rowLast = CInt(row + Me.ExpandedWorksheet.Cells(10, iCol).MergeArea.RowCount - 1)

            If colLast > col Then
                CommonUtility.SafeUnMergeRange(Me.ExpandedWorksheet.Cells(10, iCol).MergeArea)
                Me.ExpandedWorksheet.Cells(10, col, 10, colLast).FillRight()
            End If

            If rowLast > row Then
                CommonUtility.SafeUnMergeRange(Me.ExpandedWorksheet.Cells(10, iCol).MergeArea)
            End If

            ' Borders on both header rows are removed for every column in 26 to MaxCol, whether or
            ' not it was merged.
            ExpandedWorksheet.Cells(10, iCol).Borders.LineStyle = SpreadsheetGear.LineStyle.None
            ExpandedWorksheet.Cells(11, iCol).Borders.LineStyle = SpreadsheetGear.LineStyle.None

        Next

    End Sub

End Class
End Namespace
