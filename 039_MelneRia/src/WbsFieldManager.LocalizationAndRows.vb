' Sets up and synchronises a three-sheet workbook grid in which each row edits one WBS field
' definition. Localize writes localized group titles, column titles with help comments, and tab
' names on all three sheets. CreateDefaultRow blanks a row and installs the list drop-downs, while
' FillValidationDropDowns reinstalls only the drop-downs on one sheet. UpdateFieldFromRow reads a
' row of the active sheet back into its field object, and FillRowForField writes a field into a
' row; the two are inverse mappings over the same column indexes and the same localized Yes/No,
' type and total strings, so a change to a column or a resource must be made in both.
' AllowedToString and StringToAllowed convert the context flags to and from delimited text, using
' the delimiter from the ValidationList entries for columns 18 and 19.
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports Ixdaza.CommonApi

Partial Public Class WbsFieldManager
    Inherits System.Windows.Forms.Form

    ' Common/unique Prefixes for buttons created in cells

#Region "INITIALIZATION FUNCTIONS"

    ''' <summary>
    ''' Gives all three sheets the same header layout: row 0 holds group titles and row 1 holds
    ''' column titles, each with a help comment. The column indexes used here are the ones
    ''' UpdateFieldFromRow reads and FillRowForField writes. Columns 20 and 21 hold raw multilingual
    ''' strings and get no title.
    ''' </summary>
    Private Sub Localize()
        ' The fixed bound requires the workbook to contain at least three worksheets; indexes 0 to
        ' 2 are used throughout this class.
        For sheetidx As Integer = 0 To 2
            Dim sheet As IWorksheet = Me.wbView.ActiveWorkbook.Worksheets(sheetidx)
            Dim sheetValues = CType(sheet, IValues)
            ' Group titles go in row 0 above the first column of each group: General over column
            ' 3, Progress over 13, Breakdown over 15 and Allowance over 16. IValues indexes are
            ' zero-based row and column.
            sheetValues.SetText(0, 3, My.Resources.WbsFieldmanager_TitlesGeneral)
            sheetValues.SetText(0, 16, My.Resources.WbsFieldmanager_TitlesAllowance)
            sheetValues.SetText(0, 13, My.Resources.WbsFieldmanager_TitlesProgress)
            sheetValues.SetText(0, 15, My.Resources.WbsFieldmanager_TitlesBreakdown)
            sheetValues.SetText(1, 1, My.Resources.WbsFieldmanager_TitlesNumericID)
            ' CommentCell leaves a cell that already has a comment untouched, so running Localize
            ' again adds no duplicate comments and does not refresh an existing comment's text.
            CommentCell(sheet.Cells(1, 1), My.Resources.WbsFieldmanager_CommentsNumericID)
            sheetValues.SetText(1, 2, My.Resources.WbsFieldmanager_TitlesMnemonic)
            CommentCell(sheet.Cells(1, 2), My.Resources.WbsFieldmanager_CommentsMnemonic)
            sheetValues.SetText(1, 3, My.Resources.WbsFieldmanager_TitlesShownFieldName)
            CommentCell(sheet.Cells(1, 3), My.Resources.WbsFieldmanager_CommentsShownFieldName)
            sheetValues.SetText(1, 4, My.Resources.WbsFieldmanager_TitlesSubHeader)
            CommentCell(sheet.Cells(1, 4), My.Resources.WbsFieldmanager_CommentsSubHeader)
            sheetValues.SetText(1, 5, My.Resources.WbsFieldmanager_TitlesComment)
            CommentCell(sheet.Cells(1, 5), My.Resources.WbsFieldmanager_CommentsComment)
            sheetValues.SetText(1, 6, My.Resources.WbsFieldmanager_TitlesFieldType)
            CommentCell(sheet.Cells(1, 6), My.Resources.WbsFieldmanager_CommentsFieldType)
            sheetValues.SetText(1, 7, My.Resources.WbsFieldmanager_TitlesHasFormula)
            CommentCell(sheet.Cells(1, 7), My.Resources.WbsFieldmanager_CommentsHasFormula)
            sheetValues.SetText(1, 8, My.Resources.WbsFieldmanager_TitlesReturnValueToQuantityOfEstimate)
            CommentCell(sheet.Cells(1, 8), My.Resources.WbsFieldmanager_CommentsReturnValueToQuantityOfEstimate)
            sheetValues.SetText(1, 9, My.Resources.WbsFieldmanager_TitlesReturnValueToQuantityOfProgress)
            CommentCell(sheet.Cells(1, 9), My.Resources.WbsFieldmanager_CommentsReturnValueToQuantityOfProgress)
            sheetValues.SetText(1, 10, My.Resources.WbsFieldmanager_TitlesFormula)
            CommentCell(sheet.Cells(1, 10), My.Resources.WbsFieldmanager_CommentsFormula)
            sheetValues.SetText(1, 11, My.Resources.WbsFieldmanager_TitlesConditionalFormula)
            CommentCell(sheet.Cells(1, 11), My.Resources.WbsFieldmanager_CommentsConditionalFormula)
            sheetValues.SetText(1, 12, My.Resources.WbsFieldmanager_TitlesShowInTotalRows)
            CommentCell(sheet.Cells(1, 12), My.Resources.WbsFieldmanager_CommentsShowInTotalRows)
            sheetValues.SetText(1, 13, My.Resources.WbsFieldmanager_TitlesProgressField)
            CommentCell(sheet.Cells(1, 13), My.Resources.WbsFieldmanager_CommentsProgressField)
            sheetValues.SetText(1, 14, My.Resources.WbsFieldmanager_TitlesProgressLevel)
            CommentCell(sheet.Cells(1, 14), My.Resources.WbsFieldmanager_CommentsProgressLevel)
            sheetValues.SetText(1, 15, My.Resources.WbsFieldmanager_TitlesBreakdownOptions)
            CommentCell(sheet.Cells(1, 15), My.Resources.WbsFieldmanager_CommentsBreakdownOptions)
            sheetValues.SetText(1, 16, My.Resources.WbsFieldmanager_TitlesVisibleInEstimate)
            CommentCell(sheet.Cells(1, 16), My.Resources.WbsFieldmanager_CommentsVisibleInEstimate)
            sheetValues.SetText(1, 17, My.Resources.WbsFieldmanager_TitlesVisibleInProgress)
            CommentCell(sheet.Cells(1, 17), My.Resources.WbsFieldmanager_CommentsVisibleInProgress)
            sheetValues.SetText(1, 18, My.Resources.WbsFieldmanager_TitlesAllowed)
            CommentCell(sheet.Cells(1, 18), My.Resources.WbsFieldmanager_CommentsAllowed)
            sheetValues.SetText(1, 19, My.Resources.WbsFieldmanager_TitlesAllowEntry)
            CommentCell(sheet.Cells(1, 19), My.Resources.WbsFieldmanager_CommentsAllowEntry)
        Next
        ' Tabs are named after the loop. Each resource string is passed through Utility.SheetName
        ' before it is assigned. FillRowForField relies on index 1 being the breakdown-fields
        ' sheet when it adds its option buttons.
        Me.wbView.ActiveWorkbook.Worksheets(0).Name = Utility.SheetName(My.Resources.WbsFieldmanager_TabFreeFields)
        Me.wbView.ActiveWorkbook.Worksheets(1).Name = Utility.SheetName(My.Resources.WbsFieldmanager_TabBreakdownFields)
        Me.wbView.ActiveWorkbook.Worksheets(2).Name = Utility.SheetName(My.Resources.WbsFieldmanager_TabNativeFields)

    End Sub

    ''' <summary>
    ''' Adds a help comment only when the cell has none; an existing comment is kept exactly as it
    ''' is.
    ''' </summary>
    Private Sub CommentCell(ByVal Cell As IRange, ByVal tooltip As String)
        ' Help infobox description on cell
        If Cell.Comment Is Nothing Then
            ' The comment's text comes straight from the resource string passed in by Localize.
            Dim ZellComment = Cell.AddComment(tooltip)
            Dim CommentFont = ZellComment.Shape.TextFrame.Characters.Font
            ' The body text is set to non-bold, the shape width is fixed at 150, and the text is
            ' locked.
            CommentFont.Bold = False
            ZellComment.Shape.Width = 150
            ZellComment.Shape.TextFrame.LockText = True
        End If
    End Sub

    ''' <summary>
    ''' We created a specific sub to apply a new validation list to an existing row
    ''' </summary>
    ''' <param name="sheetIdx"></param>
    ''' <param name="row"></param>
    Private Sub FillValidationDropDowns(ByVal sheetIdx As Integer, ByVal row As Integer)
        ' BeginUpdate and EndUpdate are paired in Try/Finally, so the view resumes even if setting
        ' up validation throws. Passing ChangeValues = False makes CreateDefaultRow touch only
        ' sheetIdx and keep the row's current values.
        Me.wbView.BeginUpdate()
        Try
            ' It only affects the selected row at selected sheet
            CreateDefaultRow(row, False, sheetIdx)
        Finally
            Me.wbView.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' When ChangeValues is True (the default), it processes all three sheets whatever SheetIdx
    ''' says: text columns are cleared and each drop-down gets its default value. When it is False,
    ''' only the sheet equal to SheetIdx is processed and only validation is replaced. For example,
    ''' CreateDefaultRow(5) resets row 5 on sheets 0, 1 and 2, while CreateDefaultRow(5, False, 1)
    ''' reinstalls only the lists in row 5 of sheet 1. With False and the default SheetIdx of -1, no
    ''' sheet matches and nothing happens.
    ''' </summary>
    Private Sub CreateDefaultRow(ByVal row As Integer, Optional ChangeValues As Boolean = True, Optional ByVal SheetIdx As Integer = -1)
        For currentSheetIdx As Integer = 0 To 2
            ' Skips every sheet other than SheetIdx, but only in validation-only mode.
            If Not (ChangeValues) AndAlso currentSheetIdx <> SheetIdx Then Continue For

            Dim sheet As IWorksheet = Me.wbView.ActiveWorkbook.Worksheets(currentSheetIdx)
            Dim sheetValues = CType(sheet, IValues)
            Dim strFieldTypes As String = ""

            ' Clears the free-text columns (1 to 5, 10, 11, 13, 14, 18 to 21). Columns 6 to 9, 12,
            ' 16 and 17 get their defaults from the drop-down blocks below. Column 15 is not
            ' touched here.
            If ChangeValues Then
                sheetValues.SetText(row, 1, "")     ' Native ID = No Content
                sheetValues.SetText(row, 2, "")     ' Mnemonic
                sheetValues.SetText(row, 3, "")     ' Shown Field Name
                sheetValues.SetText(row, 20, "")     ' Shown Field Name
                sheetValues.SetText(row, 4, "")     ' Sub Header
                sheetValues.SetText(row, 21, "")     ' Sub Header
                sheetValues.SetText(row, 5, "")     ' Comment
                sheetValues.SetText(row, 10, "")     ' Formula
                sheetValues.SetText(row, 11, "")     ' Conditional Formula
                sheetValues.SetText(row, 13, "")    ' Progress Field
                sheetValues.SetText(row, 14, "")    ' Progress Level 
                sheetValues.SetText(row, 18, "")    ' Display Context
                sheetValues.SetText(row, 19, "")    ' Edit Context
            End If

            'Field Type Validation
            strFieldTypes = ""
            ' Each item is prefixed with the separator, and the leading separator is stripped at
            ' the end. With separator ',' and items A, B, C, D this builds ",A,B,C,D" and then
            ' "A,B,C,D", which becomes the validation list formula.
            strFieldTypes &= QDAPI.Common.ListSeparator & My.Resources.WbsFieldManager_FieldTypeNumeric
            strFieldTypes &= QDAPI.Common.ListSeparator & My.Resources.WbsFieldManager_FieldTypeDate
            strFieldTypes &= QDAPI.Common.ListSeparator & My.Resources.WbsFieldManager_FieldTypeText
            strFieldTypes &= QDAPI.Common.ListSeparator & My.Resources.WbsFieldManager_FieldTypeAny
            strFieldTypes = strFieldTypes.TrimStart(QDAPI.Common.ListSeparator)

            Dim myRangeFieldType As IRange = sheet.Cells(row, 6)
            ' This update pair wraps only the field-type block. When called from
            ' FillValidationDropDowns, it is nested inside that method's own pair.
            Me.wbView.BeginUpdate()
            ' Deleting first replaces whatever validation the cell already had. This is what lets
            ' FillValidationDropDowns re-run over a filled row.
            myRangeFieldType.Validation.Delete()
            ' Because ShowError is False, text outside the list is not rejected by an error alert.
            ' UpdateFieldFromRow maps any unrecognised type text to Undefined.
            myRangeFieldType.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.Between, strFieldTypes, Nothing)
            myRangeFieldType.Validation.ShowError = False
            If ChangeValues Then
                ' The default Any has no case of its own in UpdateFieldFromRow, so it falls
                ' through to Undefined; FillRowForField shows Undefined as Any again.
                myRangeFieldType.Value = My.Resources.WbsFieldManager_FieldTypeAny
            End If
            Me.wbView.EndUpdate()
            myRangeFieldType = Nothing

            'ShowInTotals Validation
            strFieldTypes = ""
            ' The totals list has three entries: Nothing, Sum and Formula. The default Nothing is
            ' read back as FieldShowInTotalsKind.None.
            strFieldTypes &= QDAPI.Common.ListSeparator & My.Resources.FieldManager_TotalNothing
            strFieldTypes &= QDAPI.Common.ListSeparator & My.Resources.FieldManager_TotalSum
            strFieldTypes &= QDAPI.Common.ListSeparator & My.Resources.FieldManager_TotalFormula
            strFieldTypes = strFieldTypes.TrimStart(QDAPI.Common.ListSeparator)
            Dim myRangeShowInTotals As IRange
            myRangeShowInTotals = sheet.Cells(row, 12)
            myRangeShowInTotals.Validation.Delete()
            myRangeShowInTotals.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.Between, strFieldTypes, Nothing)
            myRangeShowInTotals.Validation.ShowError = False
            If ChangeValues Then
                myRangeShowInTotals.Value = My.Resources.FieldManager_TotalNothing
            End If
            myRangeShowInTotals = Nothing


            'Has Formula Validation
            Dim strElement As String
            ' The two-item list (No, then Yes) is built once and reused for columns 7, 8, 9, 16
            ' and 17. Columns 7 to 9 default to No and the visibility columns 16 and 17 default to
            ' Yes. Readers compare the cell text with General_Yes exactly, so anything else counts
            ' as False.
            strFieldTypes = ""
            strElement = My.Resources.General_No
            strFieldTypes &= QDAPI.Common.ListSeparator & strElement

            strElement = My.Resources.General_Yes
            strFieldTypes &= QDAPI.Common.ListSeparator & strElement
            strFieldTypes = strFieldTypes.TrimStart(QDAPI.Common.ListSeparator)

            Dim myRangeHasFormula As IRange

            myRangeHasFormula = sheet.Cells(row, 7)
            myRangeHasFormula.Validation.Delete()
            myRangeHasFormula.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.Between, strFieldTypes, Nothing)
            myRangeHasFormula.Validation.ShowError = False
            If ChangeValues Then
                myRangeHasFormula.Value = My.Resources.General_No
            End If
            myRangeHasFormula = Nothing

            Dim myRangeReturnToQtyEstimate As IRange
            ' Column 8 uses the same Yes/No list; its value is read into
            ' ReturnValueToQuantityOfEstimate.
            myRangeReturnToQtyEstimate = sheet.Cells(row, 8)
            myRangeReturnToQtyEstimate.Validation.Delete()
            myRangeReturnToQtyEstimate.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.Between, strFieldTypes, Nothing)
            myRangeReturnToQtyEstimate.Validation.ShowError = False
            If ChangeValues Then
                myRangeReturnToQtyEstimate.Value = My.Resources.General_No
            End If
            myRangeReturnToQtyEstimate = Nothing

            'ReturnQtyProgress = 9
            Dim myRangeReturnToQtyProgress As IRange
            ' Column 9 uses the same Yes/No list; its value is read into
            ' ReturnValueToQuantityOfProgress.
            myRangeReturnToQtyProgress = sheet.Cells(row, 9)
            myRangeReturnToQtyProgress.Validation.Delete()
            myRangeReturnToQtyProgress.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.Between, strFieldTypes, Nothing)
            myRangeReturnToQtyProgress.Validation.ShowError = False
            If ChangeValues Then
                myRangeReturnToQtyProgress.Value = My.Resources.General_No
            End If
            myRangeReturnToQtyProgress = Nothing

            'Visible In Estimate == col idx = 16
            Dim myVisibleInEstimate As IRange
            ' Unlike the formula and quantity flags, the visibility flags default to Yes.
            myVisibleInEstimate = sheet.Cells(row, 16)
            myVisibleInEstimate.Validation.Delete()
            myVisibleInEstimate.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.Between, strFieldTypes, Nothing)
            myVisibleInEstimate.Validation.ShowError = False
            If ChangeValues Then
                myVisibleInEstimate.Value = My.Resources.General_Yes
            End If
            myVisibleInEstimate = Nothing

            'Visible In Progress == col idx = 17
            Dim myVisibleInProgress As IRange
            myVisibleInProgress = sheet.Cells(row, 17)
            myVisibleInProgress.Validation.Delete()
            myVisibleInProgress.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.Between, strFieldTypes, Nothing)
            myVisibleInProgress.Validation.ShowError = False
            If ChangeValues Then
                myVisibleInProgress.Value = My.Resources.General_Yes
            End If
            myVisibleInProgress = Nothing

        Next
    End Sub

#End Region

#Region "MAIN FUNCTIONS"

    ''' <summary>
    ''' Looks up the row's field with GetFieldAtRow and returns Nothing at once if there is none.
    ''' Otherwise it copies each column into the field, but only where IsPropertyEditable allows, so
    ''' a non-editable property keeps its value whatever the cell shows. Cells are read through
    ''' ActiveSheetValues, so row refers to the active sheet. The same field object is modified in
    ''' place and returned.
    ''' </summary>
    Private Function UpdateFieldFromRow(ByVal row As Integer) As QDAPI.WbsField
        Dim field As QDAPI.WbsField = GetFieldAtRow(row)
        If field Is Nothing Then
            Return field
        End If

        ' Standard field settings
        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.Mnemonic) Then
            field.Mnemonic = Me.ActiveSheetValues(row, 2).Text
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.FieldName) Then
            ' Column 20 goes to the raw multilingual string first, then column 3 to FieldName.
            ' FillRowForField writes both columns back from these same two properties. Column 21
            ' and SubHeader below follow the same pattern.
            field.FieldNameMultilingual.RawString = Me.ActiveSheetValues(row, 20).Text
            field.FieldName = Me.ActiveSheetValues(row, 3).Text
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.SubHeader) Then
            field.SubHeaderMultilingual.RawString = Me.ActiveSheetValues(row, 21).Text
            field.SubHeader = Me.ActiveSheetValues(row, 4).Text
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.Comment) Then
            field.Comment = Me.ActiveSheetValues(row, 5).Text
        End If


        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.DataType) Then
            ' Compares against the localized type names. Any other text, including empty text or
            ' Any, gives Undefined.
            Dim strDataType As String = Me.ActiveSheetValues(row, 6).Text
            If strDataType = My.Resources.WbsFieldManager_FieldTypeDate Then
                field.DataType = WbsFieldDataType.Date_
            ElseIf strDataType = My.Resources.WbsFieldManager_FieldTypeNumeric Then
                field.DataType = WbsFieldDataType.Number
            ElseIf strDataType = My.Resources.WbsFieldManager_FieldTypeText Then
                field.DataType = WbsFieldDataType.Text_
            Else
                field.DataType = WbsFieldDataType.Undefined
            End If
        End If


        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.HasFormula) Then
            ' The comparison is an exact string match, so text with different case or extra spaces
            ' reads as False.
            field.HasFormula = (Me.ActiveSheetValues(row, 7).Text = My.Resources.General_Yes)
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.IncludeInQtyOfMyEstimate) Then
            field.ReturnValueToQuantityOfEstimate = (Me.ActiveSheetValues(row, 8).Text = My.Resources.General_Yes)
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.IncludeInQtyOfMyProgress) Then
            field.ReturnValueToQuantityOfProgress = (Me.ActiveSheetValues(row, 9).Text = My.Resources.General_Yes)
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.Formula) Then
            field.Formula = Me.ActiveSheetValues(row, 10).Text
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.ConditionalFormula) Then
            field.ConditionalFormula = Me.ActiveSheetValues(row, 11).Text
            ' A value that is not blank has all leading '=' and space characters stripped, then
            ' gets "= " as its prefix. For example, "=A1>0" becomes "= A1>0" and " = =x" becomes
            ' "= x". A value that is only whitespace is stored exactly as read.
            If field.ConditionalFormula.Trim <> "" Then
                field.ConditionalFormula = "= " & field.ConditionalFormula.TrimStart("= ".ToCharArray)
            End If
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.ShowInTotals) Then
            ' Sum maps to SumOfChildren and Formula to TotalFormula; any other text, including
            ' Nothing, maps to None.
            Dim myShowInTotals As String = Me.ActiveSheetValues(row, 12).Text
            If myShowInTotals = My.Resources.FieldManager_TotalSum Then
                field.ShowInTotals = FieldShowInTotalsKind.SumOfChildren
            ElseIf myShowInTotals = My.Resources.FieldManager_TotalFormula Then
                field.ShowInTotals = FieldShowInTotalsKind.TotalFormula
            Else
                field.ShowInTotals = FieldShowInTotalsKind.None
            End If
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.ProgressField) Then
            field.ProgressField = Me.ActiveSheetValues(row, 13).Text
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.ProgressStatement) Then
            ' The fixed literal "Estimate" maps to 1, empty text to 0, and any other text is
            ' parsed as an integer, so "3" gives 3. Non-numeric text such as "abc" makes
            ' Integer.Parse throw a FormatException, which reaches the caller. A typed "1" is
            ' stored as 1 and shown back as "Estimate".
            Select Case Me.ActiveSheetValues(row, 14).Text
                Case "Estimate"
                    field.ProgressStatement = 1
                Case ""
                    field.ProgressStatement = 0
                Case Else
                    field.ProgressStatement = Integer.Parse(Me.ActiveSheetValues(row, 14).Text)
            End Select
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.VisibleInEstimate) Then
            field.VisibleInEstimate = (Me.ActiveSheetValues(row, 16).Text = My.Resources.General_Yes)
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.VisibleInProgress) Then
            field.VisibleInProgress = (Me.ActiveSheetValues(row, 17).Text = My.Resources.General_Yes)
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.DisplayContext) Then
            ' The delimiter comes from the ValidationList entry for column 18 if there is one,
            ' otherwise " + ". It must match the delimiter FillRowForField used to join the names,
            ' or the split finds no names and the flags read as zero.
            Dim strDelimiter As String = " + " ' Default by definition
            If Me.ValidationList.ContainsKey(18) Then
                strDelimiter = Me.ValidationList(18).ValuesDelimiter
            End If
            field.DisplayContext = StringToAllowed(Me.ActiveSheetValues(row, 18).Text, strDelimiter)
        End If

        If field.IsPropertyEditable(QDAPI.WbsField.WbsFieldProperty.EditContext) Then
            ' The same delimiter lookup, here using the ValidationList entry for column 19.
            Dim strDelimiter As String = " + " ' Default by definition
            If Me.ValidationList.ContainsKey(19) Then
                strDelimiter = Me.ValidationList(19).ValuesDelimiter
            End If
            field.EditContext = StringToAllowed(Me.ActiveSheetValues(row, 19).Text, strDelimiter)
        End If


        Return field
    End Function


    ''' <summary>
    ''' Writes a field's properties as text into a row of the active sheet; it does not install
    ''' validation. ignoreRangeChangedEvent is forced to True while it writes, so logic gated by
    ''' that flag does not react to these writes. The previous flag value is restored in Finally, so
    ''' nested calls and exceptions leave the flag as it was found.
    ''' </summary>
    Private Sub FillRowForField(ByVal row As Integer, ByVal field As QDAPI.WbsField)
        Dim savedIgnoreRangeChanged As Boolean = ignoreRangeChangedEvent
        ignoreRangeChangedEvent = True
        Try
            ' First we set the value if the fields
            Me.ActiveSheetValues.SetText(row, 1, field.NumericID.ToString)
            Me.ActiveSheetValues.SetText(row, 2, field.Mnemonic)
            Me.ActiveSheetValues.SetText(row, 3, field.FieldName)
            Me.ActiveSheetValues.SetText(row, 20, field.FieldNameMultilingual.RawString)
            Me.ActiveSheetValues.SetText(row, 4, field.SubHeader)
            Me.ActiveSheetValues.SetText(row, 21, field.SubHeaderMultilingual.RawString)
            Me.ActiveSheetValues.SetText(row, 5, field.Comment)

            ' This is the inverse of the type mapping in UpdateFieldFromRow; Undefined and any
            ' other value are shown as Any.
            Select Case field.DataType
                Case WbsFieldDataType.Date_
                    Me.ActiveSheetValues.SetText(row, 6, My.Resources.WbsFieldManager_FieldTypeDate)
                Case WbsFieldDataType.Number
                    Me.ActiveSheetValues.SetText(row, 6, My.Resources.WbsFieldManager_FieldTypeNumeric)
                Case WbsFieldDataType.Text_
                    Me.ActiveSheetValues.SetText(row, 6, My.Resources.WbsFieldManager_FieldTypeText)
                Case Else
                    Me.ActiveSheetValues.SetText(row, 6, My.Resources.WbsFieldManager_FieldTypeAny)
            End Select

            If field.HasFormula Then
                Me.ActiveSheetValues.SetText(row, 7, My.Resources.General_Yes)
            Else
                Me.ActiveSheetValues.SetText(row, 7, My.Resources.General_No)
            End If

            If field.ReturnValueToQuantityOfEstimate Then
                Me.ActiveSheetValues.SetText(row, 8, My.Resources.General_Yes)
            Else
                Me.ActiveSheetValues.SetText(row, 8, My.Resources.General_No)
            End If

            If field.ReturnValueToQuantityOfProgress Then
                Me.ActiveSheetValues.SetText(row, 9, My.Resources.General_Yes)
            Else
                Me.ActiveSheetValues.SetText(row, 9, My.Resources.General_No)
            End If

            Me.ActiveSheetValues.SetText(row, 10, field.Formula)
            Me.ActiveSheetValues.SetText(row, 11, field.ConditionalFormula)

            Select Case field.ShowInTotals
                Case FieldShowInTotalsKind.SumOfChildren
                    Me.ActiveSheetValues.SetText(row, 12, My.Resources.FieldManager_TotalSum)
                Case FieldShowInTotalsKind.TotalFormula
                    Me.ActiveSheetValues.SetText(row, 12, My.Resources.FieldManager_TotalFormula)
                Case Else
                    Me.ActiveSheetValues.SetText(row, 12, My.Resources.FieldManager_TotalNothing)
            End Select

            ' A Nothing progress field and an empty one are both shown as empty text.
            If (Not field.ProgressField Is Nothing) AndAlso field.ProgressField <> "" Then
                Me.ActiveSheetValues.SetText(row, 13, field.ProgressField)
            Else
                Me.ActiveSheetValues.SetText(row, 13, "")
            End If

            ' This is the inverse of the parse in UpdateFieldFromRow: 1 is shown as "Estimate", 0
            ' as empty text, and other values as decimal text. For example, 3 becomes "3" and -2
            ' becomes "-2", both of which parse back to the same number.
            If (field.ProgressStatement = 1) Then
                Me.ActiveSheetValues.SetText(row, 14, "Estimate")
            ElseIf (field.ProgressStatement = 0) Then
                Me.ActiveSheetValues.SetText(row, 14, "")
            Else
                Me.ActiveSheetValues.SetText(row, 14, field.ProgressStatement.ToString)
            End If

            If field.VisibleInEstimate Then
                Me.ActiveSheetValues.SetText(row, 16, My.Resources.General_Yes)
            Else
                Me.ActiveSheetValues.SetText(row, 16, My.Resources.General_No)
            End If

            If field.VisibleInProgress Then
                Me.ActiveSheetValues.SetText(row, 17, My.Resources.General_Yes)
            Else
                Me.ActiveSheetValues.SetText(row, 17, My.Resources.General_No)
            End If

            ' Only on sheet 1 (the breakdown-fields tab), a breakdown field whose
            ' BreakdownInfo.Kind is not FieldPerLevelExpanded gets a button in column 15. The
            ' button's name is the common prefix followed by the field's NumericID. Other rows on
            ' that sheet have column 15 cleared, and column 15 is left as it is on sheets 0 and 2.
            ' Because AndAlso short-circuits, BreakdownInfo is read only for breakdown fields.
            If Me.ActiveSheetIndex = 1 Then
                If field.Kind = WbsFieldKind.BreakdownField AndAlso field.BreakdownInfo.Kind <> WbsBreakdownFieldKind.FieldPerLevelExpanded Then
                    wbView.AddButton(Me.ActiveSheet.Cells(row, 15), My.Resources.WbsFieldManager_EditBreakdownOptions, BUTTON_NAME_PREFIX_BREAKDOWN_OPTIONS & field.NumericID.ToString)
                Else
                    Me.ActiveSheetValues.SetText(row, 15, "")
                End If
            End If

            ' The delimiter lookup here matches the one in UpdateFieldFromRow, so the written text
            ' splits back into the same flags.
            Dim strDelimiter As String = " + " ' Default by definition
            If Me.ValidationList.ContainsKey(18) Then
                strDelimiter = Me.ValidationList(18).ValuesDelimiter
            End If
            Me.ActiveSheetValues.SetText(row, 18, AllowedToString(field.DisplayContext, strDelimiter))

            strDelimiter = " + " ' Default by definition
            If Me.ValidationList.ContainsKey(19) Then
                strDelimiter = Me.ValidationList(19).ValuesDelimiter
            End If
            Me.ActiveSheetValues.SetText(row, 19, AllowedToString(field.EditContext, strDelimiter))
        Finally
            ignoreRangeChangedEvent = savedIgnoreRangeChanged
        End Try
    End Sub

    ''' <summary>
    ''' Tests the four flags in a fixed order (Branches, Minutes, Totals, OtherEstimates) and
    ''' appends the localized name of each one that is set. The delimiter goes only between names.
    ''' For example, Branches Or Totals with " + " gives "&lt;Branches&gt; + &lt;Totals&gt;". A
    ''' value of 0 gives "", and bits outside these four flags are ignored. Each If relies on a
    ''' nonzero And result converting to True.
    ''' </summary>
    Private Shared Function AllowedToString(ByVal allowed As Ixdaza.CommonApi.WbsFieldAllowedContext, ByVal delimiter As String) As String
        Dim result As New System.Text.StringBuilder

        If (allowed And WbsFieldAllowedContext.Branches) Then
            If result.Length > 0 Then result.Append(delimiter)

            result.Append(My.Resources.WbsFieldManager_AllowedBranches)
        End If

        If (allowed And WbsFieldAllowedContext.Minutes) Then
            If result.Length > 0 Then result.Append(delimiter)

            result.Append(My.Resources.WbsFieldManager_AllowedMinutes)
        End If

        If (allowed And WbsFieldAllowedContext.Totals) Then
            If result.Length > 0 Then result.Append(delimiter)

            result.Append(My.Resources.WbsFieldManager_AllowedTotals)
        End If

        If (allowed And WbsFieldAllowedContext.OtherEstimates) Then
            If result.Length > 0 Then result.Append(delimiter)

            result.Append(My.Resources.WbsFieldManager_AllowedSharedEstimates)
        End If

        Return result.ToString
    End Function

    ''' <summary>
    ''' Splits on the whole delimiter string and keeps empty entries. It then ORs in a flag for each
    ''' of the four localized names that appears as an exact element. Order does not matter, repeats
    ''' are harmless, and unrecognised pieces add nothing. For example, "&lt;Totals&gt; +
    ''' &lt;Branches&gt;" split on " + " gives Branches Or Totals, while
    ''' "&lt;Totals&gt;+&lt;Branches&gt;" stays a single element that matches no name and gives 0.
    ''' </summary>
    Private Shared Function StringToAllowed(ByVal allowedString As String, ByVal delimiter As String) As Ixdaza.CommonApi.WbsFieldAllowedContext
        Dim result As WbsFieldAllowedContext = 0

        Dim components() As String = allowedString.Split({delimiter}, StringSplitOptions.None)

        If components.Contains(My.Resources.WbsFieldManager_AllowedBranches) Then
            result = result Or WbsFieldAllowedContext.Branches
        End If

        If components.Contains(My.Resources.WbsFieldManager_AllowedMinutes) Then
            result = result Or WbsFieldAllowedContext.Minutes
        End If

        If components.Contains(My.Resources.WbsFieldManager_AllowedTotals) Then
            result = result Or WbsFieldAllowedContext.Totals
        End If

        If components.Contains(My.Resources.WbsFieldManager_AllowedSharedEstimates) Then
            result = result Or WbsFieldAllowedContext.OtherEstimates
        End If

        Return result
    End Function

#End Region

#Region "CELL FUNCTIONS"
    ''' <summary>
    ''' Hides content and validation of a cell
    ''' </summary>
    ''' <param name="row">Row index</param>
    ''' <param name="col">Column index</param>
    Private Sub LockCell(ByVal row As Integer, ByVal col As Integer)
        ' Paints the cell with HideColor, marks it Locked, and removes its validation so no
        ' drop-down is offered. The cell's value is left in place.
        Me.ActiveSheet.Cells(row, col).Interior.Color = HideColor
        Me.ActiveSheet.Cells(row, col).Locked = True
        ' Input Message/Validation Tests
        If Me.ActiveSheet.Cells(row, col).HasValidation AndAlso Not Me.ActiveSheet.Cells(row, col).Validation Is Nothing Then
            Me.ActiveSheet.Cells(row, col).Validation.Delete()
        End If
    End Sub

#End Region

#Region "SHEET FUNCTIONS"
    ''' <summary>
    ''' when modifying categories, or a field changes its name, ... the contents of a cell in column 'TYPE' could be obsolete
    ''' So we need a sub to keep things clean
    ''' </summary>
    Private Sub AdaptDynamicValidationLists(Optional ByVal Sheetidx As Integer = -1, Optional ByVal rowInSheet As Integer = -1)
        ' A value of -1 for either argument selects a default. The sheet defaults to the active
        ' sheet index, and the row defaults to one past SheetRowsCounts for that sheet; for
        ' example, a count of 10 gives row 11.
        Dim sheetIndex As Integer = If(Sheetidx = -1, Me.ActiveSheetIndex, Sheetidx)
        Dim sheet As SpreadsheetGear.IWorksheet = Me.wbView.ActiveWorkbook.Worksheets(sheetIndex)
        Dim row As Integer = If(rowInSheet = -1, Me.SheetRowsCounts(sheetIndex) + 1, rowInSheet)

    End Sub
#End Region


End Class
