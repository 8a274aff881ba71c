' Applies background colors to BoQ cells and keeps column visibility in step across the condensed
' and expanded worksheets, the estimate's stored information and the HiddenColumns table.
' BackgroundColor picks a path from the context of the range. Condensed rows and all-in blocks are
' recolored row by row through AdaptBackgroundColorInSheets, and their task memos are rewritten.
' Price and header contexts change one stored estimate-wide color, and other contexts color the
' valid rows directly, with undo transactions opened before the edits and committed after.
' SaveHiddenColumns stores visibility, HideColumnsBasedOnProfileAndSettings reads it back to hide
' expanded columns, and GetColumnProfile combines per-column rights used for the permission
' checks.
Imports Ixdaza.CommonApi.BlobManagement
Imports QDAPI
Imports Ixdaza.CommonApi
Imports MelneRia
Imports System.Data.SQLite

Namespace Quick_Devis.NET
    Partial Public Class clBoq
        Implements ISpecialCommands


        '------------------------------------------------------------------------------
        ' Name              : BackgroundColor
        ' Description       : Assignes a color to the selected range.
        ' Parameter List    : color : The full ARGB codes of the selected color
        '                     Range : Range on which the color has to be applied
        '                             (optional; if not mentioned, the current selection
        '                             will be used.)
        ' Return type       : None.
        '------------------------------------------------------------------------------
        Friend Sub BackgroundColor(ByVal color As System.Drawing.Color, _
                                   Optional ByVal range As SpreadsheetGear.IRange = Nothing)
            ' True when the caller supplied a range. The price, header and generic paths then skip
            ' opening their own undo transaction and only apply the color, while the column-A and
            ' all-in paths always open one.
            Dim UndoIsAlreadyActivated As Boolean = True

            ' Without a range the current selection is used, and undo is recorded here because the
            ' flag becomes False.
            If range Is Nothing Then
                UndoIsAlreadyActivated = False
                range = wbView.RangeSelection
            End If

            'Proceed backgroundcolor
            frmEstimate.UnprotectBOQ()
            ' Protection is removed before the Try and restored in the Finally, so every Exit Sub
            ' inside the Try still reprotects the BOQ but skips the SaveSelectedColumnsFormatting
            ' call at the end.
            Try


                'Adding a background color  in column A on a task is treated apart:
                If range.Worksheet.Index = 0 Then
                    ' On worksheet index 0 every selected row is handled this way whatever its
                    ' column. All rows form one undo transaction, which is rolled back and
                    ' reported if any row fails.
                    Try

                        'Undo management: begin
                        clUndo.BeginTransaction(My.Resources.Resources.Undo_BackgroundColor, _
                                                GetPositionInfo(), False)

                        For row As Integer = range.Row To (range.Row + range.RowCount - 1)
                            ' The value in column 226 minus one is used as the expanded row index.
                            ' For example, a stored 40 gives expanded row 39.
                            Dim rowInExpanded As Integer = CondensedWorksheet.Cells(row, _
                                                                                    226).Value - 1
                            ' Passing the condensed row as well makes the helper recolor the
                            ' condensed cells too, but only when that row number is above 0.
                            AdaptBackgroundColorInSheets(color, rowInExpanded, row)
                            Dim InsertCode As String = CondensedWorksheet.Cells(row, 220).Value
                            ' Only a column-220 code of exactly 24 characters leads to a memo
                            ' write. Other rows keep their new colors without a memo update.
                            If Len(InsertCode) = 24 Then
                                Dim Options As New QDAPI.Estimate.TaskInfo
                                Dim Mask As New QDAPI.Estimate.TaskMask
                                ' The mask is cleared first and then only DataMemo is set, so the
                                ' mask sent with UseTaskMask selects just the memo.
                                Mask.ReturnNone()
                                Mask.DataMemo = True
                                Options.TaskMaskObject = Mask
                                Options.UseTaskMask = True
                                ' The memo bytes are read from the expanded row after
                                ' AdaptBackgroundColorInSheets has recolored it, so the order of
                                ' these two steps matters.
                                Options.DataMemo = GetBytes2Write2BoqMemo(rowInExpanded, _
                                                                          0, _
                                                                          ColumnDesc, _
                                                                          "", _
                                                                          "", _
                                                                          "")
                                ' Written through clUndo while the transaction is still open.
                                clUndo.WriteTaskInfo(Options, InsertCode, False, False, True)
                            End If

                        Next row
                        'Undo management: end
                        clUndo.CommitTransaction(Nothing)
                    Catch ex As Exception
                        ' Rollback happens before the error is reported, so no half-colored
                        ' transaction is committed.
                        clUndo.RollBackTransaction()
                        MyError(ex, True)
                    End Try

                Else
                    'End of specific action on column 0 in condensed

                    Select Case GetContext(range)

                        Case Context.BoQPartOfTotal
                            ' Part-of-total cells share one estimate-wide color. The undo entry
                            ' records the previously stored BoQPriceColor as the old value rather
                            ' than reading it from the cells.
                            If Not UndoIsAlreadyActivated Then
                                'Undo management: begin
                                clUndo.BeginTransaction(My.Resources.Resources.Undo_BackgroundColor, _
                                           GetPositionInfo(), False)

                                clUndo.SetBackGroundColorWBS(range, _
                                                       SpreadsheetGear.Drawing.Color.FromArgb(frmEstimate.BoQPriceColor), _
                                                       color)

                                'Undo management: end
                                clUndo.CommitTransaction(Nothing)
                            End If

                            ' The new color is stored on the form, persisted in the estimate
                            ' information, and then reapplied by SetPriceBackgroundColor. Exit Sub
                            ' keeps the generic path from coloring the cells again.
                            frmEstimate.BoQPriceColor = color.ToArgb
                            estimate.SetInformation("BoQPriceColor", color.ToArgb, "", False, True)
                            SetPriceBackgroundColor()
                            Exit Sub

                        ' FreeArea and the plain BoQ value columns only check formatting rights
                        ' here. When allowed, they fall through to the generic coloring after the
                        ' Select.
                        Case Context.FreeArea
                            'Check whether the user has the right to change formatting
                            If Not GetFreeAreaProfile().Formatting Then
                                Exit Sub
                            End If

                        Case Context.BoQPrice, Context.BoQUnit, _
                            Context.BoQRate, Context.BoQAmount, _
                            Context.BoQDescription

                            'Check whether the user has the right to change formatting
                            If Not GetColumnProfile().Formatting Then
                                Exit Sub
                            End If

                        ' After the rights check, a selection of entire columns falls through to
                        ' the generic path. Any other selection is colored block by block below
                        ' and then leaves the sub.
                        Case Context.BoQAllInOfTask
                            'Check whether the user has the right to change formatting
                            If Not GetColumnProfile().Formatting Then
                                Exit Sub
                            End If
                            If Not range.IsEntireColumns Then
                                ' The expanded sheet is unprotected separately for this scan, and
                                ' the Finally reprotects it even on failure.
                                ExpandedWorksheet.Unprotect("")
                                Try


                                    'check whether the selected range is in an ALL-IN.
                                    Dim OptionCode As String = ""
                                    ' Only when WhereAmI returns "B" is anything changed.
                                    ' Otherwise no transaction is opened and the sub still exits
                                    ' below.
                                    If frmEstimate.WhereAmI(False, False) = "B" Then

                                        'Undo management: begin
                                        clUndo.BeginTransaction(My.Resources.Resources.Undo_BackgroundColor, _
                                                   GetPositionInfo(), False)

                                        Dim FirstRowInAllIn, LastRowInAllIn As Integer
                                        ' For a selection below row 0, the scan bounds come from
                                        ' GetInfoOfDetailedRow: FirstRowInAllIn from the top
                                        ' selected row and LastRowInAllIn from the bottom one. A
                                        ' selection starting at row 0 scans the whole expanded
                                        ' range given by GetRowsInfo.
                                        If range.Row > 0 Then
                                            GetInfoOfDetailedRow(range.Row, _
                                                                "", _
                                                                FirstRowInAllIn, 0)
                                            GetInfoOfDetailedRow(range.Row + range.RowCount - 1, _
                                                                 "", 0, LastRowInAllIn)
                                        Else
                                            With GetRowsInfo()
                                                FirstRowInAllIn = .FirstRowInExpanded
                                                LastRowInAllIn = .LastRowInExpanded
                                            End With
                                        End If

                                        ' An empty OptionCode means no block is open. The first
                                        ' unlocked row with a value in column 0 and a matching
                                        ' context opens a block, and a locked description cell
                                        ' closes it. Example: row 10 is all-in, rows 11 and 12 are
                                        ' unlocked and row 13 is locked. The block opens at 10,
                                        ' rows 10 to 12 are colored if selected, and the memo is
                                        ' written at 13 from row 10.
                                        For row As Integer = FirstRowInAllIn To LastRowInAllIn
                                            'If OptionCode = "", then the current range is not yet in an ALL-IN
                                            If OptionCode = "" AndAlso Not DetailedValues.Item(row, 0) Is Nothing AndAlso Not ExpandedWorksheet.Cells(row, ColumnDesc).Locked Then
                                                Dim PositionContext As Context = GetContext2(ExpandedWorksheet.Cells(row, ColumnDesc), False, False)
                                                Select Case PositionContext
                                                    Case Context.BoQAllIn, Context.BoQAllins
                                                        ' FirstRowInAllIn is moved to the opening row. From
                                                        ' here on it marks the block start used for the memo
                                                        ' and for the condensed recolor.
                                                        OptionCode = DetailedValues.Item(row, 0).Text
                                                        FirstRowInAllIn = row
                                                    Case Context.BoQTaskStart, Context.BoQTaskStartAccountView, Context.BoQTaskFreeArea, Context.BoQTaskDefinition, Context.BoQTask
                                                        ' Task rows open a block only when
                                                        ' AllInParentEnabled is set. Otherwise they are
                                                        ' treated like any other row and leave OptionCode
                                                        ' empty.
                                                        If frmEstimate.AllInParentEnabled Then
                                                            OptionCode = DetailedValues.Item(row, 0).Text
                                                            FirstRowInAllIn = row
                                                        End If
                                                    Case Else
                                                        'Do nothing

                                                End Select
                                            End If
                                            'In all the cases (not yet in All-IN, already in All-IN, not in All-IN), if 
                                            'the user typed a value in column A, it is a code.
                                            If ExpandedWorksheet.Cells(row, ColumnDesc).Locked Then

                                                ' The memo is built from the block's first row and
                                                ' written under the block's code, provided that code
                                                ' has 24 characters.
                                                If Len(OptionCode) = 24 Then
                                                    Dim Options As New QDAPI.Estimate.TaskInfo
                                                    Dim Mask As New QDAPI.Estimate.TaskMask
                                                    Mask.ReturnNone()
                                                    Mask.DataMemo = True
                                                    Options.TaskMaskObject = Mask
                                                    Options.UseTaskMask = True
                                                    Options.DataMemo = GetBytes2Write2BoqMemo(FirstRowInAllIn, _
                                                                                              0, _
                                                                                              ColumnDesc, _
                                                                                              "", _
                                                                                              "", _
                                                                                              "")
                                                    clUndo.WriteTaskInfo(Options, OptionCode, False, False, True)
                                                End If

                                                ' Cleared even when no memo was written, so a locked
                                                ' description row always ends the current block.
                                                OptionCode = ""
                                            End If
                                            ' A row is recolored only if a block is open, the row
                                            ' lies inside the original selection and its
                                            ' description cell is unlocked. Rows scanned outside
                                            ' the selection only help find block boundaries.
                                            If OptionCode <> "" AndAlso row >= range.Row And row <= (range.Row + range.RowCount - 1) AndAlso Not ExpandedWorksheet.Cells(row, ColumnDesc).Locked Then
                                                If row = FirstRowInAllIn Then
                                                    ' The block's first row also recolors a condensed
                                                    ' row, whose index is the value in expanded column 5
                                                    ' minus one. Other rows pass no condensed row, so
                                                    ' only the expanded sheet changes for them.
                                                    AdaptBackgroundColorInSheets(color, row, ExpandedWorksheet.Cells(row, 5).Value - 1)
                                                Else
                                                    AdaptBackgroundColorInSheets(color, row)
                                                End If
                                            End If
                                        Next row

                                        'Undo management: end
                                        clUndo.CommitTransaction(Nothing)
                                    End If
                                Catch ex As Exception
                                    clUndo.RollBackTransaction()
                                    MyError(ex, True)
                                Finally
                                    ExpandedWorksheet.Protect("")
                                End Try

                                ' Leaving here keeps the generic path from coloring the same
                                ' partial selection a second time.
                                Exit Sub
                            End If

                        Case Else

                            ' Any context not listed above changes nothing except a header. The
                            ' header color follows the same store-and-reapply pattern as the price
                            ' color, using BoQHeaderColor.
                            If GetContext2(range, False, False) = Context.BoQHeader Then
                                If Not UndoIsAlreadyActivated Then
                                    'Undo management: begin
                                    clUndo.BeginTransaction(My.Resources.Resources.Undo_BackgroundColor, GetPositionInfo(), False)

                                    clUndo.SetBackGroundColorWBS(range, SpreadsheetGear.Drawing.Color.FromArgb(frmEstimate.BoQHeaderColor), color)

                                    'Undo management: end
                                    clUndo.CommitTransaction(Nothing)
                                End If

                                frmEstimate.BoQHeaderColor = color.ToArgb
                                estimate.SetInformation("BoQHeaderColor", color.ToArgb, "", False, True)
                                SetHeaderBackgroundColor()
                            End If

                            Exit Sub

                    End Select

                    ' The color is limited to normal rows and subtotals. The undo entry takes its
                    ' old color from this restricted range's interior, while the entry itself is
                    ' registered for the original range.
                    Dim FullValidRange As SpreadsheetGear.IRange = GetValidRange(ValidRangeType.NormalRowsAndSubTotals, _
                                                                                 range)

                    'Undo management: begin
                    If Not UndoIsAlreadyActivated Then
                        clUndo.BeginTransaction(My.Resources.Resources.Undo_BackgroundColor, GetPositionInfo(), False)

                        clUndo.SetBackGroundColorWBS(range, SpreadsheetGear.Drawing.Color.GetDrawingColor(FullValidRange.Interior.Color), _
                                                     color)

                        'Undo management: end
                        clUndo.CommitTransaction(Nothing)
                    End If
                    ' Only the restricted range is painted, so rows of other kinds inside the
                    ' selection keep their color.
                    FullValidRange.Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(color)

                    'Adjust the header background color to the optionbackgoundcolor (paper theme)
                    AdjustBGColorOfTasks(range)
                    ' If the selection touches system-colored columns, SetPriceBackgroundColor
                    ' runs again over them after the generic color was written.
                    If SelectionContainsColumns(TypeOfCols.SystemColoredBackground, range) Then

                        SetPriceBackgroundColor()

                    End If
                End If

            Catch ex As Exception
                MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try

            'reactivating the column formatting of the selected range after the background color change
            SaveSelectedColumnsFormatting(Nothing)

        End Sub
        ''' <summary>
        ''' Colors one row in the expanded sheet (column 0, the description column and every
        ''' language description column) and optionally the matching condensed row. A RowInCondensed
        ''' of 0 means the condensed sheet is skipped, so condensed row 0 can never be updated by
        ''' this helper.
        ''' </summary>
        Private Sub AdaptBackgroundColorInSheets(ByVal color As System.Drawing.Color, _
                                                 ByVal RowInExpanded As Integer, _
                                                 Optional ByVal RowInCondensed As Integer = 0)

            ' A color whose ARGB value is 0 resets instead of paints. The expanded cells copy the
            ' interior color of row 12 in the same column, and the condensed cells become
            ' transparent.
            If color.ToArgb = 0 Then
                ExpandedWorksheet.Cells(RowInExpanded, _
                                        ColumnDesc).Interior.Color = ExpandedWorksheet.Cells(12, _
                                                                                             ColumnDesc).Interior.Color
                For Each Col As Integer In ColumnDescLanguages.Keys
                    ExpandedWorksheet.Cells(RowInExpanded, _
                                           Col).Interior.Color = ExpandedWorksheet.Cells(12, _
                                                                                             Col).Interior.Color
                Next
                ExpandedWorksheet.Cells(RowInExpanded, _
                                       0).Interior.Color = ExpandedWorksheet.Cells(12, _
                                                                                 0).Interior.Color

                If RowInCondensed > 0 Then
                    CondensedWorksheet.Cells(RowInCondensed, 220).Interior.Color = SpreadsheetGear.Colors.Transparent
                    ' When condensed column 224 holds a value above 0, column 1 is shown light
                    ' blue on reset instead of transparent.
                    If CondensedWorksheet.Cells(RowInCondensed, 224).Value > 0 Then
                        CondensedWorksheet.Cells(RowInCondensed, _
                                                      1).Interior.Color = SpreadsheetGear.Colors.LightBlue
                    Else
                        CondensedWorksheet.Cells(RowInCondensed, _
                                                      1).Interior.Color = SpreadsheetGear.Colors.Transparent
                    End If
                End If
            Else
                ExpandedWorksheet.Cells(RowInExpanded, _
                                        ColumnDesc).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(color)
                For Each col As Integer In ColumnDescLanguages.Keys
                    ExpandedWorksheet.Cells(RowInExpanded, _
                                            col).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(color)
                Next
                ExpandedWorksheet.Cells(RowInExpanded, _
                                        0).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(color)

                If RowInCondensed > 0 Then
                    CondensedWorksheet.Cells(RowInCondensed, 220).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(color)
                    ' Under the same column-224 condition, column 1 gets the chosen color mixed
                    ' with light blue, so those rows stay distinguishable from ones painted with
                    ' the plain color.
                    If CondensedWorksheet.Cells(RowInCondensed, 224).Value > 0 Then
                        CondensedWorksheet.Cells(RowInCondensed, _
                                                          1).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(clColorMixer.MixColors(color, System.Drawing.Color.LightBlue))

                    Else
                        CondensedWorksheet.Cells(RowInCondensed, _
                                                         1).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(color)
                    End If
                End If
            End If


        End Sub
        ''' <summary>
        ''' Acts only in the all-in-of-task context. For each unlocked row outside the band from
        ''' TotalHeaderRow to OptionHeaderRow, it copies the non-transparent column-0 color into the
        ''' active cell's column, not into the range's columns. It returns False only after an error
        ''' was reported, and BackgroundColor ignores the result.
        ''' </summary>
        Private Function AdjustBGColorOfTasks(ByVal range As SpreadsheetGear.IRange) As Boolean
            Try
                If GetContext(range) = Context.BoQAllInOfTask Then
                    With GetRowsInfo()
                        For row As Integer = .FirstRowInExpanded To .LastRowInExpanded
                            'Exclude the Condensed rows (Chapters, Total,...), BoQ Options and total row headers
                            If (row < .TotalHeaderRow Or row > .OptionHeaderRow) AndAlso Not ExpandedWorksheet.Cells(row, wbView.ActiveCell.Column).Locked Then
                                If ExpandedWorksheet.Cells(row, 0).Interior.Color.ToArgb <> System.Drawing.Color.Transparent.ToArgb Then
                                    ExpandedWorksheet.Cells(row, wbView.ActiveCell.Column).Interior.Color = ExpandedWorksheet.Cells(row, 0).Interior.Color
                                End If
                            End If
                        Next row
                    End With
                End If
                Return True
            Catch ex As Exception
                MyError(ex, True)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The image is converted to a string through GetBytesImage and ByteArrayToStr.
        ''' ForAddedRows chooses which of two parallel slots receives it: the object field, the form
        ''' string, the persisted information key and the defined flag, all set in the same order.
        ''' </summary>
        Friend Sub SetFontImage(ByVal FontImage As Ixdaza.CommonApi.BlobManagement.BoQTaskImage, Optional ByVal ForAddedRows As Boolean = False)
            Dim Fonts As String = ByteArrayToStr(GetBytesImage(FontImage))
            If ForAddedRows Then
                Me.FontImageRows = FontImage
                frmEstimate.BoQFontsRows = Fonts
                estimate.SetInformation("BoQFontsRows", 0, Fonts, False, True)
                FontsDefinedRows = True
            Else
                Me.FontImage = FontImage
                frmEstimate.BoQFonts = Fonts
                estimate.SetInformation("BoQFonts", 0, Fonts, False, True)
                FontsDefined = True
            End If
        End Sub


        'Applicable on the whole boq when the boq is recreated
        Friend Sub FormatAllTotalRows()
            ' Condensed column 228 holds a nonzero expanded row number plus one for rows treated
            ' as totals. Each such value minus one is collected, for example 57 becomes expanded
            ' row 56.
            Dim TotalRows As New List(Of Integer)
            With GetRowsInfo()

                For r As Integer = .FirstRowInCondensed To .LastRowInCondensed

                    ' Empty cells and zeros are skipped before the number is read, so rows without
                    ' a total reference add nothing.
                    If Not CondensedValues.Item(r, 228) Is Nothing AndAlso IsNumeric(CondensedValues.Item(r, 228).Number) AndAlso CondensedValues.Item(r, 228).Number <> 0 Then
                        TotalRows.Add(CInt(CondensedValues.Item(r, 228).Number - 1))

                    End If
                Next


                For Each r As Integer In TotalRows
                    'do not format the total header rows
                    If r <> .TotalHeaderRow Then
                        FormatRow(r, r, 12, True, False, False, True)
                    End If
                Next

                ' The total header row and the two rows after it get 14 instead of 12 as the third
                ' FormatRow argument.
                For TotHeaderRowInExpanded As Integer = .TotalHeaderRow To .TotalHeaderRow + 2
                    FormatRow(TotHeaderRowInExpanded, _
                              TotHeaderRowInExpanded, _
                              14, True, False, False, True)
                Next TotHeaderRowInExpanded
            End With
            'Rebuilding also the column background colors
            SetHeaderBackgroundColor()
        End Sub
        ''' <summary>
        ''' Exposes FormatAllTotalRows through ISpecialCommands and only forwards the call.
        ''' </summary>
        Private Sub FormatAllTotalRows_DoNotCall() Implements ISpecialCommands.FormatAllTotalRows
            FormatAllTotalRows()
        End Sub
        Private ReadOnly Property MinutesFields() As Dictionary(Of String, ColumnDefiner)
            Get
                ' Loaded from the estimate on first access and cached in _MinutesFields. Nothing
                ' in this class refreshes it afterwards.
                If _MinutesFields Is Nothing Then
                    _MinutesFields = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.Minutes, False, "")
                End If
                Return _MinutesFields
            End Get
        End Property
        Private ReadOnly Property WbsFieldsRepository As QDAPI.WbsFieldsRepository
            Get
                ' Not cached here: every access goes back to the estimate.
                Return estimate.WbsFieldsRepository
            End Get
        End Property
        Friend ReadOnly Property IDOwner() As Boolean
            Get
                ' These flags report whether a column index was assigned. A value of -1 means the
                ' column is absent.
                Return (ColumnOwner <> -1)
            End Get
        End Property
        Friend ReadOnly Property MergeId() As Boolean
            Get
                Return (ColumnGuid <> -1)
            End Get
        End Property
        Friend ReadOnly Property MergingDate() As Boolean
            Get
                Return (ColumnMergingDate <> -1)
            End Get

        End Property
        Friend ReadOnly Property MergingVersion() As Boolean
            Get
                Return (ColumnMergingVersion <> -1)
            End Get
        End Property
        Friend ReadOnly Property SourceFile() As Boolean
            Get
                Return ColumnSourceFile <> -1

            End Get
        End Property
        Private Sub SaveHiddenColumns(ByVal Range As SpreadsheetGear.IRange)
            ' Admins store one shared visibility string for condensed columns 0 to MaxColForCoC.
            ' For example, with MaxColForCoC = 2 and only column 1 hidden, the string is "V,H,V".
            If estimate.UserProfile.Admin Then
                Dim Hidden As String = ""
                For i As Integer = 0 To MaxColForCoC
                    If CondensedWorksheet.Cells(0, i).EntireColumn.Hidden Then
                        Hidden &= "H,"
                    Else
                        Hidden &= "V,"
                    End If
                Next
                Hidden = Hidden.TrimEnd(","c)
                frmEstimate.BoQColumnHidden0 = Hidden
                estimate.SetInformation("BoQColumnHidden0", 0, Hidden, False, True)

            Else

                ' Non-admins compare against the admin string. A hidden column is stored for the
                ' user only if the admin did not hide it and its profile allows it visible, so
                ' columns hidden for those reasons are not saved as user choices.
                Dim HiddenSetting() As String = frmEstimate.BoQColumnHidden0.Split(","c)
                Dim HiddenColumns As New List(Of Integer)
                For i As Integer = 0 To MaxColForCoC
                    If CondensedWorksheet.Cells(0, i).EntireColumn.Hidden AndAlso HiddenSetting(i) <> "H" AndAlso GetColumnProfileCondensed(i).Visible AndAlso Not HiddenColumns.Contains(i) Then
                        HiddenColumns.Add(i)
                    End If
                Next
                ' inExpanded False with columnsToSave Nothing synchronizes the user's complete
                ' condensed set, adding new entries and removing stale ones.
                SaveHiddenColumnsForUserToDB(False, Nothing, HiddenColumns)
            End If


            ' The expanded-sheet part runs only when a range on the expanded sheet is given.
            If Range IsNot Nothing AndAlso Range.Worksheet Is ExpandedWorksheet Then

                If estimate.UserProfile.Admin Then
                    For Each Area As SpreadsheetGear.IRange In Range.Areas
                        For i As Integer = Area.Column To Area.Column + Area.ColumnCount - 1
                            Dim field As WbsField = WbsFieldsRepository.GetField(GetColumnNumericIdInExpanded(i))
                            ' Only fields whose HiddenByAdmin differs from the column's current
                            ' hidden state are flipped and saved, so unchanged columns cause no
                            ' repository writes.
                            If Not field Is Nothing AndAlso ExpandedWorksheet.Cells(0, i).EntireColumn.Hidden <> field.Formatting.HiddenByAdmin Then
                                field.Formatting.HiddenByAdmin = Not field.Formatting.HiddenByAdmin
                                WbsFieldsRepository.UpdateField(field, QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.Formatting)

                                'Setting the column settings in the column headers (row6)
                                If ExpandedWorksheet.Cells(0, i).EntireColumn.Hidden Then
                                    If Not ExpandedWorksheet.Cells(6, i).Text.Contains("H") Then
                                        ' Row 6 keeps the column's flags as text. Hiding turns
                                        ' "VE" into "EH", and showing turns "HE" into "EV", so H
                                        ' and V never appear together.
                                        ExpandedWorksheet.Cells(6, i).Value = ExpandedWorksheet.Cells(6, i).Text.Replace("V", "") & "H"
                                    End If
                                Else
                                    If Not ExpandedWorksheet.Cells(6, i).Text.Contains("V") Then
                                        ExpandedWorksheet.Cells(6, i).Value = ExpandedWorksheet.Cells(6, i).Text.Replace("H", "") & "V"
                                    End If
                                End If
                            End If
                        Next
                    Next
                Else
                    ' Non-admins scan expanded columns from 26 up to the first empty heading in
                    ' row 0, at most column 255. Only columns with a numeric ID in row 1 that
                    ' intersect the range are considered.
                    For i As Integer = 26 To 255
                        If ExpandedWorksheet.Cells(0, i).Text = "" Then
                            Exit For
                        Else
                            If IsNumeric(ExpandedWorksheet.Cells(1, i).Value) AndAlso Not Range.Intersect(ExpandedWorksheet.Cells(0, i).EntireColumn) Is Nothing Then
                                Dim field As WbsField = WbsFieldsRepository.GetField(GetColumnNumericIdInExpanded(i))
                                If Not field Is Nothing Then
                                    Dim hidden As Boolean = WasColumnInExpandedHiddenByUser(i, field)
                                    ' The user flag is written only when it changes.
                                    If field.Formatting.HiddenByUser <> hidden Then
                                        field.Formatting.HiddenByUser = hidden
                                        WbsFieldsRepository.UpdateField(field, QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.Formatting)
                                    End If
                                End If
                            End If
                        End If
                    Next i

                End If
            End If
        End Sub
        ''' <summary>
        ''' A hidden column counts as hidden by the user only if several conditions hold: the admin
        ''' did not hide it and its profile allows it visible. It must also be shown in the current
        ''' mode, and it must have no condensed reference or one within MaxColForCoC. A column
        ''' hidden for any of those other reasons is therefore not recorded as the user's choice.
        ''' </summary>
        Private Function WasColumnInExpandedHiddenByUser(col As Integer, field As WbsField) As Boolean
            Dim Hidden As Boolean

            Hidden = False
            If ExpandedWorksheet.Cells(0, col).EntireColumn.Hidden AndAlso Not field.Formatting.HiddenByAdmin AndAlso WbsFieldsRepository.GetColumnProfileInExpandedWbs(field).Visible Then
                ' Edit mode bypasses the mode check. Otherwise a progress statement requires
                ' VisibleInProgress and an estimate requires VisibleInEstimate.
                If frmEstimate.EditEnabled OrElse ((Not estimate.IsProgressStatement OrElse field.VisibleInProgress) AndAlso (estimate.IsProgressStatement OrElse field.VisibleInEstimate)) Then
                    If Not CondensedRefs.ContainsKey(col) OrElse CondensedRefs(col) <= MaxColForCoC Then
                        Hidden = True
                    End If
                End If
            End If
            Return Hidden
        End Function
        ''' <summary>
        ''' Synchronizes the user's rows for one sheet by difference. IDs hidden but not yet saved
        ''' are inserted, and saved IDs no longer hidden are deleted. A columnsToSave of Nothing
        ''' means every ID may be touched; otherwise only the listed IDs are. Example: saved {3,5},
        ''' hidden {5,7}, list Nothing gives an insert of 7 and a delete of 3.
        ''' </summary>
        Private Sub SaveHiddenColumnsForUserToDB(ByVal inExpanded As Boolean, ByVal columnsToSave As List(Of Integer), ByVal hiddenColumnsByUser As List(Of Integer))
            Dim locExpanded As String = "0"
            If inExpanded Then locExpanded = "1"

            Dim ColumnIDs As New List(Of Integer)
            ' The same command is reused. After Fill, its CommandText is replaced for each insert
            ' and delete while the @User parameter stays attached.
            Dim Query As New SQLiteCommand("Select ColumnID From HiddenColumns Where User = @User" & String.Format(" AND Expanded = {0}", locExpanded), estimate.EstimateConnection)
            Query.Parameters.AddWithValue("@User", estimate.UserProfile.ProfileID)
            Dim Hiddendapter As New SQLiteDataAdapter(Query)
            Dim Table As New DataTable
            Hiddendapter.Fill(Table)

            'Getting the records in the HiddenColumns table which have the current user assigned to it.
            'This way, we will record only the data for which the user has access rights.
            For Each dr As DataRow In Table.Rows
                ' Duplicate rows collapse to one ID, so the later insert and delete checks see
                ' each column once.
                If Not ColumnIDs.Contains(CInt(dr(0))) Then ColumnIDs.Add(CInt(dr(0)))
            Next dr

            For Each hiddenCol As Integer In hiddenColumnsByUser
                If columnsToSave Is Nothing OrElse columnsToSave.Contains(hiddenCol) Then
                    If Not ColumnIDs.Contains(hiddenCol) Then
                        Query.CommandText = "Insert Into HiddenColumns (User, ColumnID, Expanded) VALUES(@User," & hiddenCol & String.Format(", {0})", locExpanded)
                        Query.ExecuteNonQuery()
                    End If
                End If
            Next hiddenCol
            For Each SavedHiddenColumn As Integer In ColumnIDs
                If columnsToSave Is Nothing OrElse columnsToSave.Contains(SavedHiddenColumn) Then
                    If Not hiddenColumnsByUser.Contains(SavedHiddenColumn) Then
                        Query.CommandText = "Delete From HiddenColumns Where User = @User" & String.Format(" AND Expanded = {0} AND ColumnID = ", locExpanded) & SavedHiddenColumn
                        Query.ExecuteNonQuery()
                    End If
                End If
            Next

        End Sub
        ''' <summary>
        ''' Starts from the default profile and turns off any right that any column in any area
        ''' lacks, so one restricted column restricts the whole selection. Worksheet index 0 uses
        ''' the condensed profile. A calculated field with a formula also makes the result not
        ''' editable.
        ''' </summary>
        Friend Function GetColumnProfile(Optional ByVal Range As SpreadsheetGear.IRange = Nothing) As UserProfile.Profile
            If Range Is Nothing Then Range = wbView.RangeSelection
            Dim p As New UserProfile.Profile
            p.SetDefault()
            For Each area As SpreadsheetGear.IRange In Range.Areas
                For col As Integer = area.Column To area.Column + area.ColumnCount - 1
                    Dim p2 As UserProfile.Profile
                    If Range.Worksheet.Index = 0 Then
                        p2 = GetColumnProfileCondensed(col)
                    Else
                        p2 = GetColumnProfileExpanded(col)
                    End If
                    If Not p2.Editable Then p.Editable = False
                    If Not p2.Visible Then p.Visible = False
                    If Not p2.RowHandling Then p.RowHandling = False
                    If Not p2.Formatting Then p.Formatting = False

                    Dim field As WbsField = GetFieldBelongingToColumnInExpanded(col)
                    If Not field Is Nothing AndAlso field.Kind = WbsFieldKind.CalculatedField AndAlso field.HasFormula Then p.Editable = False
                Next

            Next
            Return p
        End Function
        Private Function GetColumnProfileCondensed(ByVal column As Integer) As UserProfile.Profile
            ' Column 3 of the condensed view becomes read-only in three cases: the Transfered flag
            ' is set, a progress statement has ColumnReturnQtyProgress assigned, or an estimate
            ' has ColumnReturnQtyEstimate assigned.
            GetColumnProfileCondensed = frmEstimate.clUserProfile.GetColumnProfile("A", column.ToString, "", "")
            'Condensed view: not editable if the column is the column with the progress/more percentage & the progress bar is already transfered to final.

            If column = 3 AndAlso (estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.Transfered) OrElse (estimate.IsProgressStatement AndAlso ColumnReturnQtyProgress <> -1) OrElse Not estimate.IsProgressStatement AndAlso ColumnReturnQtyEstimate <> -1) Then

                GetColumnProfileCondensed.Editable = False

            End If
            Return GetColumnProfileCondensed
        End Function
        Private Function GetColumnProfileExpanded(ByVal column As Integer) As UserProfile.Profile

            ' The profile comes from the repository for the field mapped to this expanded column.
            Dim field As WbsField = GetFieldBelongingToColumnInExpanded(column)
            If Not field Is Nothing Then
                Return WbsFieldsRepository.GetColumnProfileInExpandedWbs(field)
            End If

        End Function

        Private Sub HideColumnsBasedOnProfileAndSettings()
            'Get the columns which were hidden by the user (the HiddenColumns table also contains data about the users which hid columns
            'in the Condensed view. Keep only the columns meant for the local user.
            Dim HiddenColumns As New List(Of Integer)

            ' Admins load no per-user list, so only the admin, profile, mode and
            ' condensed-reference rules apply to them.
            If Not estimate.UserProfile.Admin Then
                Dim Query As New SQLiteCommand("Select ColumnID From HiddenColumns Where User = @User AND Expanded = 1", estimate.EstimateConnection)
                Query.Parameters.AddWithValue("@User", estimate.UserProfile.ProfileID)
                Dim Hiddendapter As New SQLiteDataAdapter(Query)
                Dim Table As New DataTable
                Hiddendapter.Fill(Table)

                'Getting the records in the HiddenColumns table which have the current user assigned to it.
                'This way, we will record only the data for which the user has access rights.
                For Each dr As DataRow In Table.Rows
                    ' Duplicate IDs are kept once.
                    If Not HiddenColumns.Contains(CInt(dr(0))) Then HiddenColumns.Add(CInt(dr(0)))
                Next dr
            End If

            ' Scans expanded columns from 26 until the first empty row-0 heading, at most column
            ' 255, and recomputes every scanned column's hidden state.
            For column As Integer = 26 To 255
                If ExpandedWorksheet.Cells(0, column).Text = "" Then
                    Exit For
                Else
                    ' Row 1 holds the numeric column ID compared against the user's stored IDs. A
                    ' non-numeric value never counts as hidden by the user.
                    Dim UserHidden As Boolean = IsNumeric(ExpandedWorksheet.Cells(1, column).Value) AndAlso HiddenColumns.Contains(CInt(ExpandedWorksheet.Cells(1, column).Value))
                    ' A column is hidden if any rule applies: row 6 contains H, the profile hides
                    ' it, or outside edit mode row 6 has P in a progress statement or E in an
                    ' estimate. It is also hidden if its condensed reference is beyond
                    ' MaxColForCoC or the user hid it.
                    ExpandedWorksheet.Cells(0, column).EntireColumn.Hidden = (ExpandedWorksheet.Cells(6, column).Text.Contains("H") OrElse Not GetColumnProfileExpanded(column).Visible OrElse _
                        (Not frmEstimate.EditEnabled AndAlso ((estimate.IsProgressStatement AndAlso ExpandedWorksheet.Cells(6, column).Text.Contains("P")) OrElse (Not estimate.IsProgressStatement AndAlso ExpandedWorksheet.Cells(6, column).Text.Contains("E")))) OrElse _
                        (CondensedRefs.ContainsKey(column) AndAlso CondensedRefs(column) > MaxColForCoC)) OrElse UserHidden
                    'Row 6 contains the setting for the view start
                    'So, expanded.columns should be:
                    '1) not hidden by profile
                    '2) not hidden by admin
                    '3) not in E if not in edit mode / not in P if not in P+ edit mode
                    '4) visible in the condensed view.
                    '5) hidden by the user's setting
                End If
            Next column
            ' Runs once after all scanned columns have their final hidden state.
            MergeHeader()

        End Sub
    End Class
End Namespace
