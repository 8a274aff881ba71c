' Writes a stored BoQ task memo back into the detailed and condensed worksheets, replays undo and
' redo entries for BoQ edits, and applies forced prices or coefficients to branches.
' Write2BoqFromBoqMemo decodes the memo into a task image and writes one detailed row per buffer
' entry; only the first entry colours and fills the matching condensed row. The undo and redo
' handlers restore the tab and selection, then push the stored text through EndEditBOQ. When that
' call does not report success, they write the cell directly. HandleForcedEntryInBranch spreads a
' value typed on a branch over the minute rows beneath it in the SQLite BoQ table, then
' recalculates those rows.
Imports Ixdaza.CommonApi.BlobManagement
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands



#Region "members"


    ''' <summary>
    ''' Returns how many detailed rows the memo occupies: the buffer length, or 1 when that length
    ''' is zero. Buffer entry i2 goes to row TheStartingRowInDetailled + i2, so a three-entry memo
    ''' starting at row 40 fills rows 40 to 42. Entry 0 also drives the condensed row, while later
    ''' entries fill item, unit and quantity cells. With OnlyFormatting set, no text is written;
    ''' only styles and colours are applied. A RowInCondensed of -1 means the row is looked up from
    ''' the detailed row the first time it is needed.
    ''' </summary>
    Private Function Write2BoqFromBoqMemo(TheStartingRowInDetailled As Integer, DataMemo() As Byte, Optional RowInCondensed As Integer = -1, Optional IsAMinute As Boolean = False, Optional TotalRowInDetailed As Integer = -1, Optional OnlyFormatting As Boolean = False) As Integer
        Dim pBoqTaskImage As BoQTaskImage = QDAPI.BlobManager.GetBoqTaskImage(DataMemo)
        Dim TheRow, i2 As Integer
        Dim FontBold, FontItalic, FontUnderlined, FontStrikeThrough As Boolean
        Dim FontSize, Halign1, Valign1, Orientation As Integer
        Dim FontName, Description As String
        Dim EndlessLoopCounter As Integer
        Dim ForeColor As System.Drawing.Color = System.Drawing.Color.Black
        Dim Backcolor As System.Drawing.Color = System.Drawing.Color.Transparent
        Write2BoqFromBoqMemo = 1
        FontName = ""
        FontBold = False
        FontItalic = False
        FontUnderlined = False
        Description = ""
        EndlessLoopCounter = 0
        Dim NewWrapText As Boolean

        ' A memo without a buffer is given a single entry, so reading its length below does not
        ' fail and one row is still written.
        If pBoqTaskImage.BoQTaskBuffer Is Nothing Then pBoqTaskImage.SetSize(1)
        EndlessLoopCounter = pBoqTaskImage.BoQTaskBuffer.Length

        Dim descriptionRange As IRange

        '' No need to protect or unprotect BoQ worksheets, as they're unlocked and unprotected from the start.
        For TheRow = TheStartingRowInDetailled To TheStartingRowInDetailled + EndlessLoopCounter - 1
            ' i2 starts at zero and is advanced at the end of each pass, so it always indexes the
            ' buffer entry that belongs to TheRow.
            With pBoqTaskImage.BoQTaskBuffer(i2)
                Description = .Description
                Halign1 = .Halign
                NewWrapText = .WrapText
                Valign1 = .Valign
                Orientation = .Orientation
                FontName = .FontName
                FontSize = .FontSize
                FontBold = .FontBold
                FontItalic = .FontItalic
                FontUnderlined = .FontUnderlined
                FontStrikeThrough = .FontStrikeThrough
                ForeColor = .ForeColor
                Backcolor = .BackColor
            End With

            ' Outline and shadow are always cleared, since the memo carries no value for them.
            Dim Fontoutline As Boolean = False
            Dim FontShadow As Boolean = False

            ''It is faster to write the text of the entire row, then select all contiguous cells to format them.
            descriptionRange = CellsImageDetailed(TheRow, ColumnDesc)
            ' The leading apostrophe makes the sheet store the localised text as a string, so
            ' descriptions that look like numbers or formulas are not converted. The main column
            ' gets the text for an empty language key; each extra language column gets the text
            ' for its own language code.
            If Not OnlyFormatting Then CellsImageDetailed(TheRow, ColumnDesc).Value = "'" & QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(Description, "")
            For Each key In ColumnDescLanguages.Keys
                If Not OnlyFormatting Then CellsImageDetailed(TheRow, key).Value = "'" & QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(Description, ColumnDescLanguages(key))
                ' Each language column is unioned into one range, so the formatting below is
                ' applied once to all description cells of the row.
                descriptionRange = descriptionRange.Union(CellsImageDetailed(TheRow, key))
            Next key
            descriptionRange.Locked = False
            descriptionRange.HorizontalAlignment = Halign1
            descriptionRange.WrapText = NewWrapText
            descriptionRange.VerticalAlignment = Valign1
            descriptionRange.Orientation = Orientation
            descriptionRange.Font.Name = FontName
            descriptionRange.Font.Size = FontSize
            descriptionRange.Font.Bold = FontBold
            descriptionRange.Font.Italic = FontItalic
            ' The memo's underline flag is mapped to single underline or none.
            If FontUnderlined = True Then
                descriptionRange.Font.Underline = UnderlineStyle.[Single]
            Else
                descriptionRange.Font.Underline = UnderlineStyle.None
            End If
            descriptionRange.Font.Strikethrough = FontStrikeThrough
            descriptionRange.Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ForeColor)

            ' Any non-white background is painted over the description cells plus column 0. White
            ' is treated as no colour: those cells take back the interior colours of row 12 in the
            ' same columns instead of being painted white.
            If Backcolor.ToArgb <> System.Drawing.Color.White.ToArgb Then
                descriptionRange.Union(CellsImageDetailed(TheRow, 0)).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(Backcolor)
            Else
                CellsImageDetailed(TheRow, ColumnDesc).Interior.Color = CellsImageDetailed(12, ColumnDesc).Interior.Color
                For Each key In ColumnDescLanguages.Keys
                    CellsImageDetailed(TheRow, key).Interior.Color = CellsImageDetailed(12, key).Interior.Color
                Next key
                CellsImageDetailed(TheRow, 0).Interior.Color = CellsImageDetailed(12, 0).Interior.Color
            End If

            ' Only the first buffer entry touches the condensed sheet. When column 224 of that row
            ' holds a value above zero, column 1 gets a light-blue shade, blended with the
            ' background if one is set. Column 220 always takes the plain background.
            If i2 = 0 Then
                If RowInCondensed = -1 Then RowInCondensed = Me.GetRowInCondensed(TheRow)
                Dim IsMinuteItalic As Boolean = CondensedWorksheet.Cells(RowInCondensed, 224).Value > 0
                If Backcolor.ToArgb <> System.Drawing.Color.White.ToArgb Then
                    CondensedWorksheet.Cells(RowInCondensed, 220).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(Backcolor)
                    If IsMinuteItalic Then
                        CondensedWorksheet.Cells(RowInCondensed, 1).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(QDAPI.clColorMixer.MixColors(Backcolor, System.Drawing.Color.LightBlue))
                    Else
                        CondensedWorksheet.Cells(RowInCondensed, 1).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(Backcolor)
                    End If
                Else
                    CondensedWorksheet.Cells(RowInCondensed, 220).Interior.Color = Colors.Transparent
                    If IsMinuteItalic Then
                        CondensedWorksheet.Cells(RowInCondensed, 1).Interior.Color = Colors.LightBlue
                    Else
                        CondensedWorksheet.Cells(RowInCondensed, 1).Interior.Color = Colors.Transparent
                    End If
                End If
            End If
            descriptionRange.Font.OutlineFont = Fontoutline
            descriptionRange.Font.Shadow = FontShadow

            If Not OnlyFormatting Then

                ' Unit text is written for every entry in each unit language column, but only the
                ' rows after the first are unlocked.
                For Each key In ColumnUnitLanguages.Keys
                    CellsImageDetailed(TheRow, key).Value = "'" & QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(pBoqTaskImage.BoQTaskBuffer(i2).Unit, ColumnUnitLanguages(key))
                    If i2 >= 1 Then CellsImageDetailed(TheRow, key).Cells.Locked = False
                Next key

                Dim pTaskInfo As QDAPI.Estimate.TaskInfo
                Dim pTaskMask As QDAPI.Estimate.TaskMask
                Dim expFormula As String

                ' The RowInCondensed found at the colour step is reused here, because the
                ' parameter was overwritten there.
                If i2 = 0 Then
                    If RowInCondensed = -1 Then RowInCondensed = Me.GetRowInCondensed(TheRow)
                    ' The memo quantity is copied only when condensed column 3 is zero and the
                    ' memo text is non-empty and non-numeric. The text is tried with its other
                    ' decimal mark swapped for the local separator, and the swap is kept only if
                    ' the result reads as a number. A formula such as "=A1*2" stays non-numeric,
                    ' so it is stored as the string "'=A1*2". Because it starts with "=", it is
                    ' also added as a comment further down.
                    If CellsImageCondensed(RowInCondensed, 3).Cells.Value = 0 AndAlso pBoqTaskImage.BoQTaskBuffer(i2).Quantity <> "" AndAlso Not IsNumeric(pBoqTaskImage.BoQTaskBuffer(i2).Quantity) Then

                        expFormula = pBoqTaskImage.BoQTaskBuffer(i2).Quantity
                        If QDAPI.Common.DecimalSeparator = "." Then
                            If IsNumeric(expFormula.Replace(",", ".")) Then expFormula = expFormula.Replace(",", ".")
                        ElseIf QDAPI.Common.DecimalSeparator = "," Then
                            If IsNumeric(expFormula.Replace(".", ",")) Then expFormula = expFormula.Replace(".", ",")
                        End If
                        If IsNumeric(expFormula) Then
                            CellsImageCondensed(RowInCondensed, 3).Cells.Value = expFormula
                            pTaskInfo = New QDAPI.Estimate.TaskInfo
                            pTaskMask = New QDAPI.Estimate.TaskMask
                            pTaskInfo.TaskMaskObject = pTaskMask
                            pTaskInfo.UseTaskMask = True
                            pTaskInfo.Quantity = CDbl(expFormula)
                            pTaskMask.Quantity = True
                            ' The task is keyed by the text in column 220 of the condensed row.
                            ' The mask marks only Quantity, so no other task field is written.
                            estimate.WriteTaskInfo(pTaskInfo, CellsImageCondensed(RowInCondensed, 220).Text)
                        Else
                            CellsImageCondensed(RowInCondensed, 3).Cells.Value = "'" & expFormula
                        End If
                    End If
                    ' Old comments are cleared first, so a stale formula comment does not survive.
                    ' A quantity starting with "=" is then attached as a comment in three places:
                    ' on the detailed row when the row is a minute, otherwise on the total row
                    ' when one is given, and always on condensed column 3.
                    CellsImageDetailed(TheRow, ColumnQty).ClearComments()
                    CellsImageCondensed(RowInCondensed, 3).ClearComments()
                    If TotalRowInDetailed > 0 Then CellsImageDetailed(TotalRowInDetailed, ColumnQty).ClearComments()
                    If pBoqTaskImage.BoQTaskBuffer(i2).Quantity.StartsWith("=") Then
                        If IsAMinute Then
                            CellsImageDetailed(TheRow, ColumnQty).AddComment(pBoqTaskImage.BoQTaskBuffer(i2).Quantity)
                        ElseIf TotalRowInDetailed > 0 Then
                            CellsImageDetailed(TotalRowInDetailed, ColumnQty).AddComment(pBoqTaskImage.BoQTaskBuffer(i2).Quantity)
                        End If
                        CellsImageCondensed(RowInCondensed, 3).AddComment(pBoqTaskImage.BoQTaskBuffer(i2).Quantity)
                    End If
                End If

                If i2 >= 1 Then
                    CellsImageDetailed(TheRow, ColumnItem).Value = "'" & pBoqTaskImage.BoQTaskBuffer(i2).Item
                    CellsImageDetailed(TheRow, ColumnItem).Cells.Locked = False
                    CellsImageDetailed(TheRow, ColumnUnit).Value = "'" & QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(pBoqTaskImage.BoQTaskBuffer(i2).Unit, "")
                    CellsImageDetailed(TheRow, ColumnUnit).Cells.Locked = False
                    ' For later entries, a quantity that parses to zero leaves the cell empty
                    ' rather than showing 0. Any other quantity, numeric or not, is stored as
                    ' text. The item, unit and quantity cells are then unlocked for editing.
                    If IsNumeric(pBoqTaskImage.BoQTaskBuffer(i2).Quantity) AndAlso CDbl(pBoqTaskImage.BoQTaskBuffer(i2).Quantity) = 0 Then
                        CellsImageDetailed(TheRow, ColumnQty).Value = ""
                    Else
                        CellsImageDetailed(TheRow, ColumnQty).Value = "'" & pBoqTaskImage.BoQTaskBuffer(i2).Quantity
                    End If
                    CellsImageDetailed(TheRow, ColumnQty).Cells.Locked = False

                End If
            End If
            i2 = i2 + 1
        Next

        ' A zero-length buffer still reports 1 row consumed, matching the single row the caller
        ' expects.
        If EndlessLoopCounter > 0 Then
            Write2BoqFromBoqMemo = EndlessLoopCounter
        Else
            Write2BoqFromBoqMemo = 1
        End If

    End Function

    ''' <summary>
    ''' Acts only when column 221 of the condensed row is zero. It counts BoQ records whose
    ''' BOQHexIndex starts with the significant part of column 220, and sums the rows after the
    ''' given one. With 5 matches on row 30, the range runs from row 31 to row 34 (30 + 5 - 1).
    ''' </summary>
    Private Sub PlaceProperFormulaInBOQBranch(ByVal RowInCondensed As Integer)

        If CondensedWorksheet.Cells(RowInCondensed, 221).Value = 0 Then
            Dim RecordsToSum As Integer = CountRecordsInBOQ("WHERE `BOQHexIndex` LIKE '" & QDAPI.Common.SignificantPart(CondensedWorksheet.Cells(RowInCondensed, 220).Text) & "%'")
            PlaceASumIfFormulaInBOQ(RowInCondensed, RowInCondensed + 1, RowInCondensed + RecordsToSum - 1, Nothing)
        End If

    End Sub


    ''' <summary>
    ''' Replays each changed field of a multi-cell edit on the expanded sheet, using the old values
    ''' for undo and the new ones for redo. Each value goes through EndEditBOQ inside
    ''' BeginUpdate/EndUpdate. When that call leaves pAllright False, the value is written straight
    ''' into the cell: as a formula if it starts with "=", otherwise as a value. The sheet's
    ''' protection state is saved and restored around that write. SetPosition runs even when
    ''' AlsoAction is False.
    ''' </summary>
    Private Sub UndoRedoMultipleEdit(editinfo As MultiEditInfo, Undo As Boolean)
        If editinfo.AlsoAction Then
            If frmEstimate.TabControl1.SelectedIndex <> frmEstimate.Tabs("B") Then frmEstimate.TabControl1.SelectedIndex = frmEstimate.Tabs("B")
            For Each key In editinfo.ChangedFields.Keys
                Dim item As MultiEditInfo.OldNewData = editinfo.ChangedFields(key)
                Dim data As String = ""
                If Undo Then data = item.OldData Else data = item.NewData

                Dim pAllright As Boolean = False
                wbView.BeginUpdate()
                EndEditBOQ(editinfo.RowInExpanded, key, data, pAllright, True, "", Nothing, False, False)
                wbView.EndUpdate()
                If Not pAllright Then
                    Dim UnprotectExpanded = ExpandedWorksheet.ProtectContents
                    ExpandedWorksheet.Unprotect("")
                    If data.StartsWith("=") Then
                        ExpandedWorksheet.Cells(editinfo.RowInExpanded, key).Formula = data
                    Else
                        ExpandedWorksheet.Cells(editinfo.RowInExpanded, key).Value = data
                    End If
                    If UnprotectExpanded Then ExpandedWorksheet.Protect("")
                End If
            Next
        End If
        SetPosition(editinfo)
    End Sub

    ''' <summary>
    ''' The undo entry is passed on as a MultiEditInfo, and True selects the old data.
    ''' </summary>
    Private Sub UndoMultipleEdit(posInfo As clUndoBase2.PositionInfo)
        UndoRedoMultipleEdit(posInfo, True)
    End Sub

    ''' <summary>
    ''' False selects the new data for the replay.
    ''' </summary>
    Private Sub RedoMultipleEdit(posInfo As clUndoBase2.PositionInfo)
        UndoRedoMultipleEdit(posInfo, False)
    End Sub

    ''' <summary>
    ''' Replays the stored undo text at the saved position. If the edit is linked to a minutes entry
    ''' that has its own undo function, that function runs afterwards.
    ''' </summary>
    Private Sub UndoEdit(posInfo As clUndoBase2.PositionInfo)
        Dim editinfo As EditInfo = posInfo
        UndoRedoEdit(posInfo, editinfo.Undodata)
        If Not editinfo.PosInfoMinutes Is Nothing Then
            If Not editinfo.PosInfoMinutes.UndoFunction Is Nothing Then
                editinfo.PosInfoMinutes.UndoFunction.Invoke(editinfo.PosInfoMinutes)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of UndoEdit, using the redo text and the linked redo function.
    ''' </summary>
    Private Sub RedoEdit(posInfo As clUndoBase2.PositionInfo)
        Dim editinfo As EditInfo = posInfo
        UndoRedoEdit(posInfo, editinfo.Redodata)
        If Not editinfo.PosInfoMinutes Is Nothing Then
            If Not editinfo.PosInfoMinutes.RedoFunction Is Nothing Then
                editinfo.PosInfoMinutes.RedoFunction.Invoke(editinfo.PosInfoMinutes)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saved tabs below index 2 are selected on the form; any other saved tab only switches the
    ''' workbook view to its tab 1. The saved range and cell are restored before AlsoAction is
    ''' tested, so even a position-only entry moves the selection.
    ''' </summary>
    Private Sub UndoRedoEdit(posinfo As clUndoBase2.PositionInfo, entry As String)
        If posinfo.SelectedTab < 2 Then
            frmEstimate.TabControl1.SelectedIndex = posinfo.SelectedTab
            wbView.SelectAndBringToFront()
        Else
            wbView.ActiveTabIndex = 1
        End If
        wbView.RangeSelection = posinfo.SelectedRange
        posinfo.SelectedCell.Activate()

        If posinfo.AlsoAction Then
            Dim row As Integer = wbView.ActiveCell.Row
            Dim column As Integer = wbView.ActiveCell.Column
            Dim FormulaBeforeEdit As String = wbView.ActiveCell.Formula
            Dim Allright As Boolean = False

            wbView.BeginUpdate()
            ' The entry is applied to the active cell through EndEditBOQ. If that call does not
            ' report success, the entry is set directly as the cell formula, with protection
            ' lifted and then returned to its earlier state.
            EndEditBOQ(row, column, entry, Allright, True, "", Nothing, False, False)
            wbView.EndUpdate()
            If Not Allright Then
                Dim prot1 As Boolean = wbView.ActiveWorksheet.ProtectContents
                wbView.ActiveWorksheet.Unprotect("")
                wbView.ActiveCell.Formula = entry
                If prot1 Then wbView.ActiveWorksheet.Protect("")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Columns without a validation list accept any text. A run of 100 spaces followed by "[" is
    ''' shortened to two spaces before the lookup, so text with that wide padding is compared in its
    ''' two-space form. The text passes if the list contains it or contains "[FreeInput]". Otherwise
    ''' a delayed message is shown and False is returned.
    ''' </summary>
    Private Function ValidationCheck(column As Integer, text As String) As Boolean
        If Not wbView.ValidationList Is Nothing AndAlso wbView.ValidationList.ContainsKey(column) Then
            text = text.Replace(" ".PadRight(100) & "[", "  [")
            Dim valideValues As List(Of String) = wbView.ValidationList(column).ValidValues
            If valideValues.Contains(text) OrElse valideValues.Contains("[FreeInput]") Then Return True
            frmEstimate.DelayedMessage(My.Resources.Minutes_Msg_EnteredTextNotValid)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns False only when the user cancels the child-deletion dialog. The dialog appears only
    ''' for an empty entry on workbook tab 1, when the cell's context is a mass-timber or branch
    ''' type. Every other case keeps DeleteChildsAndTasksOnly and returns True. The form is disposed
    ''' after its choice is read.
    ''' </summary>
    Private Function GetChildMode(Entry As String, row As Integer, column As Integer, ByRef Childmode As QDAPI.Estimate.ChildOptions) As Boolean
        Childmode = QDAPI.Estimate.ChildOptions.DeleteChildsAndTasksOnly
        Dim result As Boolean
        If wbView.ActiveTabIndex = 1 AndAlso Entry = "" Then
            Dim itemType = GetContext2(ExpandedWorksheet.Cells(row, column), False, False)
            ' The two empty cases leave the Select and fall through to the dialog; every other
            ' context returns at once.
            Select Case itemType
                Case QDAPI.Common.Context.Mass_Timber, QDAPI.Common.Context.MassTimberPro
                Case QDAPI.Common.Context.Branch, QDAPI.Common.Context.BranchPro
                Case Else
                    Return True
            End Select
            Dim ff As New frmDeleteChildOptions
            Dim re = ff.ShowDialog(frmEstimate)
            Childmode = ff.DeleteChildOption
            ff.Dispose()
            If re = DialogResult.Cancel Then
                result = False
            Else
                result = True
            End If
        Else
            result = True
        End If
        Return result
    End Function




    ''' <summary>
    ''' Applies a value typed on a condensed branch row to every minute row under it: a price in
    ''' column 7 or a coefficient in column 6. It runs only when column 221 is zero and column 220
    ''' holds a 24-character index. A non-empty price also needs a non-zero quantity in column 3.
    ''' Every question put to the user can end the method before anything is written.
    ''' </summary>
    Private Sub HandleForcedEntryInBranch(Entry As String, ColumnInCondensed As Integer, RowInCondensed As Integer)
        If RowInCondensed > 0 AndAlso CondensedValues(RowInCondensed, 221).Number = 0 Then
            Dim SignificantPart As String = CondensedValues(RowInCondensed, 220).Text
            If CondensedValues(RowInCondensed, 3).Number = 0 AndAlso ColumnInCondensed = 7 AndAlso Entry <> "" Then
                MsgBox(My.Resources.NotPossibleWhenQtyIsZero, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
                Exit Sub
            End If
            If SignificantPart.Length = 24 Then
                ''it's a branch.

                Using command As New SQLite.SQLiteCommand("", estimate.EstimateConnection)
                Dim ss = QDAPI.CommonFunctions.GetSignificantPart(SignificantPart)
                Dim pForcedPrice As Double = 0
                Dim internalQty As Double

                ' The typed price becomes a ratio against the branch's cost per internal unit.
                ' Example: two minutes cost 10 and 30 with internal quantity 2 each, and the
                ' branch's internal quantity is 2. The sum is 10*2 + 30*2 = 80, the unit cost is
                ' 80 / 2 = 40, and an entry of 60 gives a ratio of 1.5.
                If ColumnInCondensed = 7 Then
                    ' Get cost
                    command.CommandText = "Select IFNULL(SUM(BOQCostDataFromMinute * BoQInternalQuantity), 0) from BoQ Where ProgressstatementItBelongs = @ProgressStatement AND BOQHexIndex Like @HexIndexPattern AND BoQIsAminute = 1"
                    command.Parameters.Clear()
                    command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                    command.Parameters.AddWithValue("@HexIndexPattern", ss & "%")
                    Dim pCost As Double = command.ExecuteScalar
                    ' Get internal quantity of branch
                    command.CommandText = "Select BoQInternalQuantity from BoQ Where ProgressstatementItBelongs = @ProgressStatement AND BOQHexIndex = @HexIndex"
                    command.Parameters.Clear()
                    command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                    command.Parameters.AddWithValue("@HexIndex", SignificantPart)
                    internalQty = CDbl(command.ExecuteScalar)

                    ' Both checks block only non-empty entries.
                    If internalQty = 0 AndAlso Entry <> "" Then MsgBox(My.Resources.NotPossibleWhenInternalQtyIsZero, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0) : Exit Sub ''Shouldn't happen but just in case, don't allow dividing by zero.
                    If pCost = 0 AndAlso Entry <> "" Then MsgBox(My.Resources.NotPossibleWhenCostIsZero, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0) : Exit Sub ''Shouldn't happen but just in case, don't allow dividing by zero.

                    pCost = pCost / internalQty
                    If IsNumeric(Entry) Then pForcedPrice = CDbl(Entry) / pCost

                End If ''if columninCondensed = 7 then
                If ColumnInCondensed = 6 Then ''coeff
                    If Entry = "" Then
                        If MsgBox(String.Format(My.Resources.RemoveAllCoefficients, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then Exit Sub
                    Else
                        If MsgBox(String.Format(My.Resources.ForceAllCoefficients, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then Exit Sub
                    End If
                Else    'qty
                    If Entry = "" Then
                        If MsgBox(String.Format(My.Resources.RemoveAllForcedPrices, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then Exit Sub
                    Else
                        If MsgBox(String.Format(My.Resources.ForceAllPrices, vbCrLf, Entry), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then Exit Sub
                    End If
                End If


                Dim pDt As DataTable
                command.CommandText = "Select BOQCostDataFromMinute, BoQHexIndex, BoQInternalQuantity, BoQQuantity from BoQ Where ProgressstatementItBelongs = @ProgressStatement AND BOQHexIndex Like @HexIndexPattern AND BoQIsAminute = 1"
                command.Parameters.Clear()
                command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                command.Parameters.AddWithValue("@HexIndexPattern", ss & "%")
                Using AR As New SQLite.SQLiteDataAdapter(command)
                pDt = New DataTable
                AR.Fill(pDt)
                End Using

                Dim varlist As New List(Of String)
                Dim TotalRowInCondensed As String = ""
                Dim pTotalForcedPrice As Double
                Dim pTaskInfo As New QDAPI.Estimate.TaskInfo
                Dim pTaskMask As New QDAPI.Estimate.TaskMask
                pTaskInfo.UseTaskMask = True
                pTaskInfo.TaskMaskObject = pTaskMask
                ' ReturnNone clears the mask once. The same TaskInfo and mask are reused for every
                ' minute, and each branch below sets the flags it needs.
                pTaskMask.ReturnNone()
                For Each Row As DataRow In pDt.Rows
                    Dim pCost As Double = Row.Item(0)
                    Dim pSignificantPart = Row.Item(1).ToString
                    Dim pInternalQty As Double = Row.Item(2)
                    Dim pQty As Double = Row.Item(3)

                    ' This test depends only on the entry and the column, never on the row. An
                    ' invalid entry therefore leaves on the first row, before any task is written.
                    If Entry = "" Then
                        pTaskMask.ForcedMode = True
                        pTaskInfo.ForcedMode = QDAPI.Estimate.ForcedMode.NotForced
                    ElseIf IsNumeric(Entry) And ColumnInCondensed = 7 Then
                        pTaskMask.ForcedMode = True
                        pTaskMask.ForcedPrice = True
                        pTaskInfo.ForcedMode = QDAPI.Estimate.ForcedMode.ForcedPrice
                        pTaskInfo.ForcedPrice = pForcedPrice * pCost
                        If pInternalQty = internalQty AndAlso pQty = 1 AndAlso (TotalRowInCondensed = "" OrElse pTotalForcedPrice < pForcedPrice * pCost) Then
                            TotalRowInCondensed = pSignificantPart
                            pTotalForcedPrice = pForcedPrice * pCost
                        End If
                    ElseIf IsNumeric(Entry) And ColumnInCondensed = 6 AndAlso CDbl(Entry) >= -400 AndAlso CDbl(Entry) <= 95 Then
                        pTaskMask.ForcedMode = True
                        pTaskMask.ForcedCoeff = True
                        pTaskInfo.ForcedMode = QDAPI.Estimate.ForcedMode.ForcedCoefficient
                        pTaskInfo.ForcedCoeff = 100 / (100 - CDbl(Entry))
                    Else
                        ''shouldn't happen
                        Exit Sub
                    End If
                    estimate.WriteTaskInfo(pTaskInfo, pSignificantPart)
                    varlist.Add(pSignificantPart)
                Next

                ' The undo stack is reset before the written rows are recalculated.
                If varlist.Count > 0 Then
                    Me.clUndo.InitUndoStack()
                    RecalcAllOrWriteRowsOnly(varlist, False)
                End If
                ' After recalculation, the branch price shown in column 7 is compared with the
                ' entry, and any gap is taken from the remembered minute. For example, an old
                ' price of 60.03 against an entry of 60 lowers that minute's forced price by 0.03.
                ' The mask still holds the price flags set in the loop.
                If TotalRowInCondensed <> "" Then
                    Dim oldPrice As Double = CondensedValues(RowInCondensed, 7).Number
                    If oldPrice <> CDbl(Entry) Then
                        pTaskInfo.ForcedPrice = pTotalForcedPrice - (oldPrice - CDbl(Entry))

                        estimate.WriteTaskInfo(pTaskInfo, TotalRowInCondensed)
                        wbView.ActiveWorkbookSet.Calculate()
                        RecalcAllOrWriteRowsOnly(TotalRowInCondensed)
                    End If
                End If
                End Using

            End If
        End If

    End Sub
#End Region

End Class
End Namespace
