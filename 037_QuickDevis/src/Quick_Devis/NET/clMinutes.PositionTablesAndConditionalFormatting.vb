' Builds the column-position tables for the minutes grid and applies per-column conditional
' formatting to it. FillInfoOnPositionTables walks VarColsMinutes once and records several things:
' which column id and sub-index sits at each grid position, the visible column range for each view
' type, the system columns, the description and unit columns, and the BoQ-view fields.
' GetStructuredListInfo reads VarInfoOnPosition, which FillInfoOnPositionTables fills, to find the
' grid position of a parent list column. InitConditionalFormatting builds format conditions in row
' 0 of a scratch workbook, rewriting bracketed field references into A1 addresses, and then copies
' those formats onto whole columns of wsheet. AddColorToWbookColors registers colours in the
' scratch workbook's 56-entry palette.
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports QDAPI
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Data
Imports SpreadsheetGear.Drawing
Imports System.Globalization
Imports System.Math
Imports LorsaTro.WorkbookView
Imports Ixdaza.Macro
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Quick_Devis.NET
Imports Microsoft.VisualBasic.FileIO
Imports SpreadsheetGear.Shapes

Namespace Quick_Devis.NET

    Partial Public Class clMinutes
        Implements IEditColumns

        Private Sub FillInfoOnPositionTables()
            Try
                ' Every overview field starts with the value -1. SortedList.Add throws on a
                ' duplicate key, so a field repeated in OverviewFields would jump to the Catch and
                ' skip all the table building below.
                OverviewList = New SortedList(Of String, Integer)
                OverviewList.Clear()
                For i = 0 To UBound(OverviewFields)
                    OverviewList.Add(OverviewFields(i), -1)
                Next
                ' Each visible-range start begins at FirstSysCol and can only shrink through Min,
                ' while each end begins at 0 and can only grow through Max. A view with no allowed
                ' field therefore keeps start FirstSysCol and end 0.
                VarInfoOnPosition.Clear()
                FirstVisibleColumnB = FirstSysCol
                FirstVisibleColumnN = FirstSysCol
                FirstVisibleColumnH = FirstSysCol
                MaxcolB = 0
                MaxcolN = 0
                MaxcolH = 0
                Coldescs = New SortedList(Of Integer, String)
                ColUnits = New SortedList(Of Integer, String)
                ColWBSFields = New SortedList(Of Integer, String)
                ColWBSFieldsFoundInWBS = New Dictionary(Of Integer, String)
                FirstDescCol = 0
                FirstUnitCol = 0

                ' Each column definition is visited once, in the collection's order. Positive
                ' PositionOfField means the field occupies grid columns, and SystemPositionOfField
                ' places it among the system columns.
                For i = 0 To VarColsMinutes.Count - 1
                    Dim coldef = VarColsMinutes.Values(i)
                    If coldef.PositionOfField > 0 Then
                        ' A multi-position field maps every column it covers to the same column id
                        ' with its sub-index. For example, PositionOfField 10 and NrOfPositions 3
                        ' give keys 10, 11 and 12 with indices 0, 1 and 2.
                        For x = 0 To coldef.NrOfPositions - 1
                            VarInfoOnPosition.Add(coldef.PositionOfField + x, New VarInfo(coldef.ColumnId, x))
                        Next
                        If FieldAllowedAccordingToFeatures(estimate, coldef, ViewType.Normal) Then
                            ' Example: with FirstSysCol 50, a field at position 3 spanning 2
                            ' positions that is allowed in the normal view sets
                            ' FirstVisibleColumnN to 3 and MaxcolN to 4, its last occupied column.
                            FirstVisibleColumnN = Min(FirstVisibleColumnN, coldef.PositionOfField)
                            MaxcolN = Max(MaxcolN, coldef.PositionOfField + coldef.NrOfPositions - 1)
                        End If
                        If FieldAllowedAccordingToFeatures(estimate, coldef, ViewType.Database) Then
                            FirstVisibleColumnB = Min(FirstVisibleColumnB, coldef.PositionOfField)
                            MaxcolB = Max(MaxcolB, coldef.PositionOfField + coldef.NrOfPositions - 1)
                        End If
                        If FieldAllowedAccordingToFeatures(estimate, coldef, ViewType.Hat) Then
                            FirstVisibleColumnH = Min(FirstVisibleColumnH, coldef.PositionOfField)
                            MaxcolH = Max(MaxcolH, coldef.PositionOfField + coldef.NrOfPositions - 1)
                        End If
                        ' A field qualifies either through the BoqView bit in AllowEntryDef or by
                        ' being a WBS-oriented return field. It is keyed by its first grid
                        ' position, so ColWBSFields lists such fields left to right.
                        If (coldef.AllowEntryDef And FieldEntryType.BoqView) <> 0 OrElse coldef.WBSOrientedReturnField Then
                            ColWBSFields.Add(coldef.PositionOfField, coldef.ColumnId)
                            Dim txt As String = ""
                            ' Only fields that clBoq reports as found get an entry in
                            ' ColWBSFieldsFoundInWBS, holding whatever txt contains after the
                            ' call.
                            If Me.frmEstimate.clBoq.ColumnIsFound(coldef.ColumnId, txt) Then
                                ColWBSFieldsFoundInWBS.Add(coldef.PositionOfField, txt)
                            End If
                        End If
                    End If
                    ' System positions are recorded only below FirstVirtualCol and without a
                    ' sub-index. The Select then stores the grid position of each system column
                    ' the rest of the class looks up by name.
                    If coldef.SystemPositionOfField > 0 And coldef.SystemPositionOfField < FirstVirtualCol Then
                        VarInfoOnPosition.Add(coldef.SystemPositionOfField, New VarInfo(coldef.ColumnId))
                        Select Case coldef.ColumnId
                            Case "TaskIndex"
                                ColTaskId = coldef.SystemPositionOfField
                            Case "LineNumber"
                                ColLineNr = coldef.SystemPositionOfField
                            Case "DatabaseSource"
                                ColDbase = coldef.SystemPositionOfField
                            Case "ReferenceToInternalArticle"
                                ColReferenceToBase = coldef.SystemPositionOfField
                            Case "RowID"
                                ColRowID = coldef.SystemPositionOfField
                            Case "SetDepth"
                                ColDepth = coldef.SystemPositionOfField
                            Case "EmbeddedExcel"
                                ColExcel = coldef.SystemPositionOfField
                            Case "EmbeddedWord"
                                ColWord = coldef.SystemPositionOfField
                            Case "IsGroupHeader"
                                ColIsGrouped = coldef.SystemPositionOfField
                        End Select
                    End If
                    ' ColLabel, Coldesc, ColUnit and ColQuantity take PositionOfField even when it
                    ' is zero or negative, which lets later checks such as ColQuantity <= 0 detect
                    ' an unplaced field. The Description and Unit columns themselves enter
                    ' Coldescs and ColUnits with empty text.
                    Select Case coldef.ColumnId
                        Case "LineNumber"
                            ColLabel = coldef.PositionOfField
                        Case "Description"
                            Coldesc = coldef.PositionOfField
                            If coldef.PositionOfField > 0 Then
                                FirstDescCol = Coldesc
                                Coldescs.Add(Coldesc, "")
                            End If
                        Case "Unit"
                            ColUnit = coldef.PositionOfField
                            If coldef.PositionOfField > 0 Then
                                FirstUnitCol = ColUnit
                                ColUnits.Add(ColUnit, "")
                            End If
                        Case "Quantity"
                            ColQuantity = coldef.PositionOfField
                    End Select
                    Dim txtunitOrColDesc As String = ""
                    ' Special description and unit columns add further entries keyed by their
                    ' position, carrying the text that GetSpecialColumnType returns. A position
                    ' already present in the list would make Add throw.
                    Select Case frmSpecialColumn.GetSpecialColumnType(coldef.ColumnId, txtunitOrColDesc)
                        Case frmSpecialColumn.SpecialColumnType.BEDescription
                            If coldef.PositionOfField > 0 Then
                                Coldescs.Add(coldef.PositionOfField, txtunitOrColDesc)
                            End If
                        Case frmSpecialColumn.SpecialColumnType.BEUnit
                            If coldef.PositionOfField > 0 Then
                                ColUnits.Add(coldef.PositionOfField, txtunitOrColDesc)
                            End If
                    End Select
                Next

                ' When the main Description field is not on the grid, the lowest-positioned
                ' special description column is used, since SortedList keys are ascending. For
                ' example, keys {7, 12} give FirstDescCol 7.
                If FirstDescCol = 0 And Coldescs.Count > 0 Then
                    FirstDescCol = Coldescs.Keys(0)
                End If
                If FirstUnitCol = 0 And ColUnits.Count > 0 Then
                    FirstUnitCol = ColUnits.Keys(0)
                End If
                ' When Quantity has no grid position, its replacement column is used instead. This
                ' happens only if the replacement exists, is placed on the grid and is not a
                ' BoqView entry field; otherwise ColQuantity stays unplaced.
                If ColQuantity <= 0 Then
                    Dim ColQuant = VarColsMinutes("Quantity")
                    Dim ReplaceMentId = ColQuant.ReplacementColumnId
                    If ReplaceMentId <> "" Then
                        If VarColsMinutes.ContainsKey(ReplaceMentId) Then
                            Dim qDef As ColumnDefiner = VarColsMinutes(ReplaceMentId)
                            If qDef.PositionOfField > 0 AndAlso (qDef.AllowEntryDef And FieldEntryType.BoqView) = 0 Then
                                ColQuantity = qDef.PositionOfField
                            End If
                        End If
                    End If
                End If
                If ColWBSFields.Count > 0 Then
                    ' The header ids are passed in ascending position order, matching the
                    ' left-to-right order of the WBS fields on the grid.
                    Dim wbsHeaderlist = ColWBSFields.Values.ToList
                    estimate.CreateBoQView("BoQViewHeaders", 0, wbsHeaderlist)
                End If

            Catch ex As Exception
                ' Any exception ends the method at that point and is reported through MyError, so
                ' the tables can be left partly filled.
                MyError(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing when the column id is unknown or no overhead sheet matches. The list is
        ''' looked up under SetOfFields when that is set, and otherwise under the column id itself.
        ''' </summary>
        Private Function GetStructuredListInfo(ColumnID As String) As MelneRia.MyWorkbookView.StructuredListInfo
            GetStructuredListInfo = Nothing
            If Me.VarColsMinutes.ContainsKey(ColumnID) Then
                Dim coldef = Me.VarColsMinutes(ColumnID)
                Dim ListName = coldef.ColumnId
                If coldef.SetOfFields <> "" Then
                    ListName = coldef.SetOfFields
                End If
                Dim wbook = estimate.GetOverheadWorkbook
                For Each wshOver As IWorksheet In wbook.Worksheets
                    ' A sheet matches when cell IV4 holds the list name and IV3 is not "TEMPLATE".
                    ' The first matching sheet in workbook order wins.
                    If wshOver.Cells("IV4").Text = ListName AndAlso wshOver.Cells("IV3").Text <> "TEMPLATE" Then
                        Dim StrucInfo As New MelneRia.MyWorkbookView.StructuredListInfo
                        StrucInfo.OverheadSheet = wshOver
                        ' Known hard column names decide the display shape first. Otherwise the
                        ' ListBox codes 2 to 5 choose it, and any other code leaves ShowWhat at
                        ' its default.
                        Select Case coldef.HardColumnName
                            Case "MaterialKindID", "TimeKindID", "PlannerKindID"
                                StrucInfo.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.KindID
                            Case "KindAndNameMT", "KindAndNameWF"
                                StrucInfo.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.KindName
                            Case "NameAndKindMT", "NameAndKindWF"
                                StrucInfo.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.NameKind
                            Case "FullNameMT", "FullNameWF"
                                StrucInfo.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.Name
                            Case Else
                                Select Case coldef.ListBox
                                    Case 2
                                        StrucInfo.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.KindID
                                    Case 3
                                        StrucInfo.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.KindName
                                    Case 4
                                        StrucInfo.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.NameKind
                                    Case 5
                                        StrucInfo.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.Name
                                End Select
                        End Select
                        ' When a parent column id exists, the first grid or system position
                        ' holding that id supplies the parent link. If the parent is not on the
                        ' grid, StrucInfo is still returned but carries no parent data.
                        Dim parentListInfo = Me.estimate.GetParentListInfo(ColumnID)
                        Dim ParentColId = parentListInfo.ParentColumnID
                        If ParentColId <> "" Then
                            For Each Key In Me.VarInfoOnPosition.Keys
                                If Me.VarInfoOnPosition(Key).ColumnID = ParentColId Then
                                    StrucInfo.AllowedChildValues = parentListInfo.AllowedChildValues
                                    StrucInfo.ParentColumn = Key
                                    StrucInfo.ParentColumnID = ParentColId
                                    StrucInfo.ChildColumnID = ColumnID
                                    Exit For
                                End If
                            Next
                        End If
                        Return StrucInfo
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Searches the first ConditionalColorCount palette slots for the colour, and appends it to
        ''' the next free slot while fewer than 56 are used. For example, with a count of 3 a new
        ''' colour goes to index 3 and the count becomes 4. Returns False only when all 56 slots are
        ''' taken.
        ''' </summary>
        Private Function AddColorToWbookColors(clr As SpreadsheetGear.Color) As Boolean
            For i = 0 To ConditionalColorCount - 1
                If Me.ConditionalWorkbook.Colors(i) = clr Then
                    Return True
                End If
            Next
            If Me.ConditionalColorCount < 56 Then
                Me.ConditionalWorkbook.Colors(Me.ConditionalColorCount) = clr
                Me.ConditionalColorCount += 1
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Only fields that are on the grid and have a non-empty ConditionalFormat are processed.
        ''' </summary>
        Private Sub InitConditionalFormatting(ByVal coldef As ColumnDefiner)
            If coldef.PositionOfField > 0 AndAlso coldef.ConditionalFormat <> "" Then
                ' The palette count restarts at 0 on each call, so colours registered for an
                ' earlier field are overwritten from index 0 onward.
                Me.ConditionalColorCount = 0
                ' The scratch workbook is created once with the invariant culture. Cells 0 to 999
                ' of its first row get the minutes gridline and font settings, so the copied
                ' formats start from the same base look.
                If Me.ConditionalWorkbook Is Nothing Then
                    Me.ConditionalWorkbook = Factory.GetWorkbook(CultureInfo.InvariantCulture)
                    Dim wshOver = Me.ConditionalWorkbook.Worksheets(0)
                    WbkViewUtility.AdaptMinutesRows(wshOver.Cells(0, 0, 0, 999), Me.MinutesGridlines, Me.MinutesFontName, Me.MinutesFontSize)
                End If
                Dim wsh = Me.ConditionalWorkbook.Worksheets(0)
                Dim rw = 0
                ' Rules are separated by "|$|", and the parts within one rule by "|~|". The same
                ' one-element array is reused for both splits, which is why its element changes
                ' before the loop.
                Dim Qtm() As String = {"|$|"}
                Dim cndRules = coldef.ConditionalFormat.Split(Qtm, StringSplitOptions.None)
                Dim NrOfColumns = coldef.NrOfPositions
                Qtm(0) = "|~|"
                ' Each column of a multi-position field gets its own condition set, because
                ' references to the field itself must point at that particular column.
                For x = coldef.PositionOfField To coldef.PositionOfField + NrOfColumns - 1
                    With wsh.Cells(rw, x).FormatConditions
                        ' Existing conditions are deleted first, so running this again replaces
                        ' the rules instead of stacking new ones onto old ones.
                        .Delete()
                        For Each Rule In cndRules
                            Dim frms = Rule.Split(Qtm, StringSplitOptions.None)
                            Dim frm = frms(0)
                            Dim refs = estimate.GetReferencedFields(coldef, frm, False)
                            For Each ref In refs
                                ' A reference to the field itself becomes the letters of the
                                ' current column x followed by row 1, since the conditions live in
                                ' row 0 of the scratch sheet.
                                If ref = coldef.ColumnId Then
                                    frm = frm.Replace("[" & ref & "]", QDAPI.Common.GetColumnAsLetters(x) & "1")
                                Else
                                    Dim mnem = estimate.GetFieldMnemonic(ref)
                                    ' Another field is located through its mnemonic, using its
                                    ' grid position if it has one and otherwise its system
                                    ' position. A reference whose field cannot be placed stays in
                                    ' bracket form.
                                    Dim ref_idx = estimate.GetPosition(ref)
                                    If VarColsMinutes.ContainsKey(mnem) Then
                                        Dim othercoldef = VarColsMinutes(mnem)
                                        Dim FldIdx As Integer = 0
                                        If othercoldef.PositionOfField > 0 Then
                                            FldIdx = othercoldef.PositionOfField
                                        ElseIf othercoldef.SystemPositionOfField > 0 Then
                                            FldIdx = othercoldef.SystemPositionOfField
                                        End If
                                        If FldIdx > 0 Then
                                            If ref_idx > -1 Then
                                                'we hebben hier te maken met een extra veld, bv het 2', of 3'... veld van prijsdetail
                                                'We moeten het veld 1,2,3... door 0,1,2... aanspreken
                                                FldIdx += ref_idx
                                            End If
                                            frm = frm.Replace("[" & ref & "]", QDAPI.Common.GetColumnAsLetters(FldIdx) & "1")
                                        End If
                                    End If
                                End If
                            Next
                            ' Formulas that mention GLV_, SYS_, PMP_ or MGT_, in any case, are
                            ' appended to GlobalVarsUsedInConditionalFormatting without a
                            ' separator.
                            If frm.ToUpper.Contains("GLV_") OrElse frm.ToUpper.Contains("SYS_") OrElse frm.ToUpper.Contains("PMP_") _
                                OrElse frm.ToUpper.Contains("MGT_") Then
                                Me.GlobalVarsUsedInConditionalFormatting &= frm
                            End If
                            Dim SingleFormat As IFormatCondition = Nothing
                            Try
                                ' A formula the engine rejects triggers a warning naming the
                                ' original rule text and the field. Return then abandons the
                                ' remaining rules and columns, and the format copy to wsheet for
                                ' this column is skipped.
                                SingleFormat = .Add(FormatConditionType.Expression, FormatConditionOperator.Equal, frm, Nothing)
                            Catch ex As Exception
                                MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.InvalidConditionalFormat, frms(0), coldef.ShownName(""), vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                                Return
                            End Try
                            ' Rules with fewer than 12 parts create a condition that has no
                            ' formatting. A value of -3 in parts 1 to 4 and 8 to 11 leaves that
                            ' property untouched, and an empty colour part is skipped.
                            If frms.Count >= 12 Then
                                If CDbl(frms(1)) <> -3 Then
                                    SingleFormat.Font.Bold = (CDbl(frms(1)) <> 0)
                                End If
                                If CDbl(frms(2)) <> -3 Then
                                    SingleFormat.Font.Italic = (CDbl(frms(2)) <> 0)
                                End If
                                If CDbl(frms(3)) <> -3 Then
                                    SingleFormat.Font.Underline = CInt(frms(3))
                                End If
                                If CDbl(frms(4)) <> -3 Then
                                    SingleFormat.Font.Strikethrough = (CDbl(frms(4)) <> 0)
                                End If
                                If frms(5) <> "" Then
                                    ' Parts 5 to 7 hold ARGB integers, which are converted through
                                    ' System.Drawing to SpreadsheetGear colours.
                                    Dim clrfont = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(System.Drawing.Color.FromArgb(CInt(frms(5))))
                                    SingleFormat.Font.Color = clrfont
                                End If
                                If frms(6) <> "" Then
                                    Dim clrBackgr = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(System.Drawing.Color.FromArgb(CInt(frms(6))))
                                    ' Background and pattern colours are entered in the palette
                                    ' before being assigned, while the font colour is not.
                                    AddColorToWbookColors(clrBackgr)
                                    SingleFormat.Interior.Color = clrBackgr
                                End If
                                If frms(7) <> "" Then
                                    Dim clrfill = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(System.Drawing.Color.FromArgb(CInt(frms(7))))
                                    AddColorToWbookColors(clrfill)
                                    SingleFormat.Interior.PatternColor = clrfill
                                End If
                                ' The index values in parts 8 to 11 are applied after the colours,
                                ' so they are set last.
                                If CDbl(frms(8)) <> -3 Then
                                    SingleFormat.Font.ColorIndex = CInt(frms(8))
                                End If
                                If CDbl(frms(9)) <> -3 Then
                                    SingleFormat.Interior.ColorIndex = CInt(frms(9))
                                End If
                                If CDbl(frms(10)) <> -3 Then
                                    SingleFormat.Interior.PatternColorIndex = CInt(frms(10))
                                End If
                                If CDbl(frms(11)) <> -3 Then
                                    SingleFormat.Interior.Pattern = CInt(frms(11))
                                End If
                            End If
                        Next
                    End With
                    ' Only the formats of the row-0 cell are pasted, and they go onto the entire
                    ' matching column of wsheet. This happens once per column, after all of that
                    ' column's rules are built.
                    Me.ConditionalWorkbook.ActiveWorksheet.Cells(0, x).Copy(Me.wsheet.Cells(0, x).EntireColumn, PasteType.Formats, PasteOperation.None, False, False)
                Next
            End If
        End Sub

    End Class

End Namespace
