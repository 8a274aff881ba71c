' Renders one estimate row of the minutes worksheet. It first classifies the row from its set,
' group and base fields, then sets locks, font colours, background tints, cell values and cell
' comments on the given sheet row. AddRow reads shared state of the partial class, such as wsheet,
' Cells, VarColsMinutes, VarInfoOnPosition, estimate and TasksLoaded, so the column maps must be
' built before it is called. Order matters: row-wide locks come first, per-column unlocks follow
' and depth-field relocks come last, so later steps override earlier ones. Fields is indexed by
' field name and then by row id, and the method changes it for base rows.
Imports MelneRia
Imports Ixdaza.CommonApi
Imports LorsaTro.Common
Imports QDAPI
Imports SpreadsheetGear
Imports clColor = SpreadsheetGear.Drawing.Color


Namespace Quick_Devis.NET

Partial Public Class clMinutes
    Implements IEditColumns


    ''' <summary>
    ''' Each dictionary read here must hold RowId, or the Dictionary indexer throws: SetVisibility,
    ''' SetDepth, IsGroupHeader, ReferenceToInternalArticle, LineNumber, TaskIndex, FreeField and
    ''' NewFreeTextField. ActualRow is the sheet row written to. AdaptAllFormatting asks for a full
    ''' restyle rather than an incremental one. RetFields maps line numbers to keys of cells that
    ''' must show locked in dark blue, and it may be Nothing.
    ''' </summary>
    Private Sub AddRow(ByVal RowId As Integer, ByVal Fields As Dictionary(Of String, Dictionary(Of Integer, Object)), ByVal ActualRow As Integer, ByVal AdaptAllFormatting As Boolean, ByVal RetFields As Dictionary(Of Integer, List(Of String)), ByVal IsParent As Boolean, ByVal IsChild As Boolean, ByVal IsFromOtherUser As Boolean)

        'if this is from Base or Productivity we need to grab the type of row and if it's a set or if we need to expand it
        Dim TypeOfRow As KindOfRow = KindOfRow.NormalRow
        ' With ShowAlwaysExpanded, IsVisible is forced to 0. No row can then become a collapsed
        ' set, and the group branch below is skipped as well.
        Dim IsVisible As Integer = If(frmEstimate.ShowAlwaysExpanded, 0, Fields("SetVisibility")(RowId))
        Dim SetDepth As Integer = Fields("SetDepth")(RowId)
        ' NextSetDepth defaults to the row's own depth, so the last row can never look like the
        ' head of a deeper set. Example: a row at SetDepth 1 with IsVisible 0, followed by a row
        ' at depth 2, becomes ExpandedRow, or ExpandedRowFromBase when it has a reference.
        Dim NextSetDepth As Integer = SetDepth
        If RowId < Fields("SetDepth").Count - 1 Then
            NextSetDepth = Fields("SetDepth")(RowId + 1)
        End If
        Dim IsGroupHeader As Integer = Fields("IsGroupHeader")(RowId)
        Dim ReferenceToInternalArticle As String = Fields("ReferenceToInternalArticle")(RowId)
        Dim LineNumber As Integer = Fields("LineNumber")(RowId)
        ' A row is an origin line only when RetFields has an entry for its line number, and only
        ' then is Identifier built.
        Dim IsOriginLine As Boolean = RetFields IsNot Nothing AndAlso RetFields.ContainsKey(LineNumber)

        Dim Identifier As String = ""
        If (IsOriginLine) Then
            Identifier = Fields("TaskIndex")(RowId) & Fields("LineNumber")(RowId)
        End If

        ' The first matching branch fixes TypeOfRow, so the order matters. A group header wins
        ' over set visibility, a hidden set row wins over a base reference, and the reference wins
        ' over the line-number test. Group kinds only arise when MinutesGrouped is set. IsVisible
        ' 1 marks the collapsed part of a set, except for rows with LineNumber 100000, which fall
        ' through to the base-row branches.
        If IsGroupHeader = 1 AndAlso MinutesGrouped AndAlso Not frmEstimate.ShowAlwaysExpanded Then
            'true only if Groups Report was used on this estimate
            If ReferenceToInternalArticle = "" Then
                'This is a collapsed group
                TypeOfRow = KindOfRow.CollapsedGroupHeader
            Else
                'This is an expanded group
                TypeOfRow = KindOfRow.CollapsedGroupHeaderFromBase
            End If
        ElseIf IsVisible = 1 And LineNumber <> 100000 Then
            'This is the hidden part of a SET
            If ReferenceToInternalArticle = "" Then
                'This is a collapsed set
                TypeOfRow = KindOfRow.CollapsedSet
            Else
                'This is an expanded set
                TypeOfRow = KindOfRow.CollapsedSetFromBase
            End If
        ElseIf ReferenceToInternalArticle <> "" Then
            'this is from productivity
            If IsVisible = 0 AndAlso SetDepth > 0 AndAlso NextSetDepth = SetDepth + 1 Then
                ' A referenced row that is not collapsed heads an expanded base set only when it
                ' is visible and the next row is exactly one level deeper; in every other case it
                ' becomes FirstRowFromBase.
                TypeOfRow = KindOfRow.ExpandedRowFromBase
            Else
                TypeOfRow = KindOfRow.FirstRowFromBase
            End If
        ElseIf LineNumber = 100000 Then
            ' A row with line number 100000 and no reference is treated as a plain base row.
            TypeOfRow = KindOfRow.RowFromBase
        Else
            'This is basic stuff
            If IsVisible = 0 AndAlso SetDepth > 0 AndAlso NextSetDepth = SetDepth + 1 Then
                'Row is hidden and contains this row
                TypeOfRow = KindOfRow.ExpandedRow
            Else
                TypeOfRow = KindOfRow.NormalRow
            End If
        End If

        'here now comes the fun
        'For rows from base, we cleanup the field "InternalArticleName"
        If estimate.DatabaseOfEstimate AndAlso (TypeOfRow = KindOfRow.RowFromBase Or
                                                (TypeOfRow = KindOfRow.ExpandedRowFromBase) Or
                                                (TypeOfRow = KindOfRow.FirstRowFromBase) Or (TypeOfRow = KindOfRow.CollapsedSetFromBase)) _
                                                AndAlso Fields.ContainsKey("InternalArticleName") Then

            ' This happens only in database estimates. Blanking the value in the caller's Fields
            ' dictionary makes the column print an empty cell for each base kind, and the change
            ' stays in Fields after the call returns.
            Fields("InternalArticleName")(RowId) = ""
        End If

        ' Column position of the reference field. It stays 0 outside database estimates, which
        ' skips the ExpandedRow lock further down.
        Dim PosOfRefInternalArrticle As Integer = 0
        If estimate.DatabaseOfEstimate Then
            PosOfRefInternalArrticle = VarColsMinutes("ReferenceToInternalArticle").PositionOfField
        End If


        ' A full restyle first clears bold, underline, italic and strikethrough on the whole row.
        ' The FreeField flags applied later then start from a clean state instead of adding to
        ' styles left from an earlier render of the same sheet row.
        If AdaptAllFormatting Then

            'Change format
            wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Bold = False
            wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Underline = UnderlineStyle.None
            wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Italic = False
            wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Strikethrough = False
        End If

        ' clColorMixer.GetColor combines these three indexes into the row tint. The cases below
        ' may change the day index, the group switch sets the group index, and FreeField sets the
        ' colour index.
        Dim DayIndexToAdapt As DBidx = DBidx.Data
        Dim GroupIndexToAdapt As GroupIdx = GroupIdx.Min
        Dim ColorIndexToAdapt As ColorIdx = ColorIdx.None

        ' Each case sets the row-wide lock and font colour for its kind, plus the marker text in
        ' column 0 (plus, minus or empty). Base kinds switch DayIndexToAdapt to Base or Base2, so
        ' their tint differs from ordinary rows.
        Select Case TypeOfRow

            ' Collapsed group headers are fully locked and bold. Their font colour and marker are
            ' reset only on a full restyle.
            Case KindOfRow.CollapsedGroupHeader
                'This is the hidden part of a group
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Locked = True
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Bold = True
                If AdaptAllFormatting Then
                    wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Color = Colors.Black
                    Cells.SetText(ActualRow, 0, "")
                End If

            Case KindOfRow.CollapsedGroupHeaderFromBase
                'This is the expanded group from base
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Locked = True
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Bold = True
                ' Dark red flags a base row nested deeper than estimate.MaxDepth. With MaxDepth 3,
                ' SetDepth 4 gives DarkRed and SetDepth 3 gives DarkBlue. The same rule recurs for
                ' each base kind below.
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Color = If(SetDepth > estimate.MaxDepth, Colors.DarkRed, Colors.DarkBlue)
                DayIndexToAdapt = DBidx.Base
                If AdaptAllFormatting Then
                    Cells.SetText(ActualRow, 0, "")
                End If

            Case KindOfRow.CollapsedSet
                'This is the hidden part of a set
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Locked = True
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Bold = True
                ' The plus marker is written on every call, not only on a full restyle, so a
                ' collapsed set always shows it.
                Cells.SetText(ActualRow, 0, My.Resources.Resources.General_SymbolPlus)
                If AdaptAllFormatting Then
                    wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Color = Colors.Black
                End If

            Case KindOfRow.CollapsedSetFromBase  'how can a set from base be collapsed ?????
                'This is the part of a set from base that is not expanded
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Locked = True
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Bold = True
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Color = If(SetDepth > estimate.MaxDepth, Colors.DarkRed, Colors.DarkBlue)
                DayIndexToAdapt = DBidx.Base
                Cells.SetText(ActualRow, 0, My.Resources.Resources.General_SymbolPlus)

            Case KindOfRow.FirstRowFromBase
                'This is the normal part of the set besides the Set Name
                'First row from base can be editable
                If (estimate.EditingOptions.GetFlag(clEditingOptions.FL.DepthField) = True) Then
                    ' With the DepthField editing option, only column 0 is locked and coloured
                    ' here, and the other columns are left to the per-column rules; without it the
                    ' whole row is locked.
                    wsheet.Cells(ActualRow, 0).Locked = True
                    wsheet.Cells(ActualRow, 0).Font.Color = If(SetDepth > estimate.MaxDepth, Colors.DarkRed, Colors.DarkBlue)
                Else
                    wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Locked = True
                    wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Color = If(SetDepth > estimate.MaxDepth, Colors.DarkRed, Colors.DarkBlue)
                End If
                DayIndexToAdapt = DBidx.Base
                If AdaptAllFormatting Then
                    Cells.SetText(ActualRow, 0, "")
                End If

            Case KindOfRow.ExpandedRowFromBase 'How can an expanded row be editable ? It sure depends on where the base comes from
                'This is the normal part of the set besides the Set Name
                If (estimate.EditingOptions.GetFlag(clEditingOptions.FL.DepthField) = True) Then
                    wsheet.Cells(ActualRow, 0).Locked = True
                    wsheet.Cells(ActualRow, 0).Font.Color = If(SetDepth > estimate.MaxDepth, Colors.DarkRed, Colors.DarkBlue)
                Else
                    wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Locked = True
                    wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Color = If(SetDepth > estimate.MaxDepth, Colors.DarkRed, Colors.DarkBlue)
                End If
                DayIndexToAdapt = DBidx.Base
                ' Expanded base set heads always show the minus marker, whatever
                ' AdaptAllFormatting says.
                Cells.SetText(ActualRow, 0, My.Resources.Resources.General_SymbolMinus)

            Case KindOfRow.RowFromBase
                'This is basic stuff but from the base
                If (estimate.EditingOptions.GetFlag(clEditingOptions.FL.DepthField) = True) Then
                    wsheet.Cells(ActualRow, 0).Locked = True
                    wsheet.Cells(ActualRow, 0).Font.Color = If(SetDepth > estimate.MaxDepth, Colors.DarkRed, Colors.DarkBlue)
                Else
                    wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Locked = True
                    wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Color = If(SetDepth > estimate.MaxDepth, Colors.DarkRed, Colors.DarkBlue)
                End If
                ' Plain base rows use Base2 rather than Base, which gives them their own tint.
                DayIndexToAdapt = DBidx.Base2
                If AdaptAllFormatting Then
                    Cells.SetText(ActualRow, 0, "")
                End If

            ' On a full restyle, each column's lock comes from its definer: AllowEntryForEditing 1
            ' gives Locked 0 (False) and any other value gives 1 (True). The loop starts at 1, so
            ' column 0 keeps the lock set elsewhere.
            Case KindOfRow.NormalRow, KindOfRow.ExpandedRow
                'Row visible and not from base - Now we deal with the visible part of the expanded rows and expanded sets
                If AdaptAllFormatting Then
                    For j As Integer = 1 To Maxcol
                        Dim ColDefiner = VarColsMinutes(VarInfoOnPosition(j).ColumnID)
                        wsheet.Cells(ActualRow, j).Locked = If(ColDefiner.AllowEntryForEditing = 1, 0, 1)
                    Next j
                    wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Font.Color = Colors.Black
                    Cells.SetText(ActualRow, 0, "")
                End If
                ' Cells whose key (Identifier plus column id) appears in RetFields for this line
                ' are locked and shown dark blue. This overrides the editability set just above.
                If IsOriginLine Then
                    For j As Integer = 1 To Maxcol
                        Dim ColDefiner = VarColsMinutes(VarInfoOnPosition(j).ColumnID)
                        Dim KeyName As String = Identifier & ColDefiner.ColumnId
                        If RetFields(LineNumber).Contains(KeyName) Then
                            wsheet.Cells(ActualRow, j).Locked = True
                            wsheet.Cells(ActualRow, j).Font.Color = Colors.DarkBlue
                        End If
                    Next
                End If
        End Select

        ' This runs after the Select, so an ExpandedRow gets the minus marker and a locked
        ' reference column whether or not a full restyle was asked for.
        If TypeOfRow = KindOfRow.ExpandedRow Then
            Cells.SetText(ActualRow, 0, My.Resources.Resources.General_SymbolMinus)
            If (PosOfRefInternalArrticle <> 0) Then wsheet.Cells(ActualRow, PosOfRefInternalArrticle).Locked = True
        End If

        'Now let's see for the group 
        Select Case IsGroupHeader
            ' IsGroupHeader values 0, 1 and 2 choose the group tint; any other value keeps
            ' GroupIdx.Min.
            Case 0
                GroupIndexToAdapt = GroupIdx.Min
            Case 1
                GroupIndexToAdapt = GroupIdx.Group1
            Case 2
                GroupIndexToAdapt = GroupIdx.Group2
        End Select
        ' AllowedToEdit gates every later unlock. Once it is False, cells stay locked even where
        ' the column rules would open them, though their font colours are still set.
        Dim AllowedToEdit As Boolean = True
        ' When editing is enabled under a Model profile, the Gantt-validation lock below is not
        ' applied.
        If frmEstimate.EditEnabled AndAlso frmEstimate.clUserProfile.Model Then

        Else
            ' With Gantt validation on and the row's task loaded with a minutes workbook, the row
            ' is locked, tinted like a Group1 header and barred from later unlocks.
            If estimate.EditingOptions.GetFlag(clEditingOptions.FL.MinutesGanttValidation) = True AndAlso TasksLoaded.ContainsKey(Fields("TaskIndex")(RowId)) AndAlso TasksLoaded(Fields("TaskIndex")(RowId)).HasMinutesWbook Then
                wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Locked = True
                GroupIndexToAdapt = GroupIdx.Group1
                AllowedToEdit = False
            End If
        End If

        ' Rows from another user are locked outright and no later step unlocks them.
        If (IsFromOtherUser) Then
            wsheet.Cells(ActualRow, 0, ActualRow, Maxcol).Locked = True
            AllowedToEdit = False
        End If

        'Now we have to go to the FreeField to get the colors
        Dim Mychar As Char() = Fields("FreeField")(RowId).ToCharArray
        Dim IsBold As Boolean = False
        Dim IsStrikeOut As Boolean = False
        Dim IsItalic As Boolean = False
        Dim IsUnderline As Boolean = False

        ' Values shorter than 10 characters carry no style or colour flags. Indexes 4 to 7 are
        ' style flags, index 8 is a colour letter, and index 11 is a hatch flag that needs at
        ' least 12 characters. Example: a 10-character value with "G" at index 8 sets the green
        ' index when ShowColorMarks is on, but cannot ask for the hatch.
        If Mychar.Length >= 10 Then
            If Mychar(4) = "X" Then IsBold = True
            If Mychar(5) = "X" Then IsItalic = True
            If Mychar(6) = "X" Then IsStrikeOut = True
            If Mychar(7) = "X" Then IsUnderline = True
            If Mychar.Length >= 12 Then
                If Mychar(11) = "X" Then
                    ' The crisscross hatch covers columns 1 to Maxcol; column 0 is left alone.
                    wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.PatternColor = Colors.LimeGreen
                    wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.Color = Colors.GreenYellow
                    wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.Pattern = Pattern.CrissCross
                End If
            End If
            ' Colour letters only count when ShowColorMarks is on. An unlisted letter leaves
            ' ColorIndexToAdapt at None.
            If frmEstimate.ShowColorMarks Then
                Select Case Mychar(8)
                    Case "Y"c
                        ColorIndexToAdapt = ColorIdx.Yellow
                        wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.Color = clColor.GetSpreadsheetGearColor(clColorMixer.GetColor(DayIndexToAdapt, GroupIndexToAdapt, ColorIdx.Yellow))
                    Case "G"c
                        ColorIndexToAdapt = ColorIdx.Green
                        wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.Color = clColor.GetSpreadsheetGearColor(clColorMixer.GetColor(DayIndexToAdapt, GroupIndexToAdapt, ColorIdx.Green))
                    Case "O"c
                        ColorIndexToAdapt = ColorIdx.Orange
                        wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.Color = clColor.GetSpreadsheetGearColor(clColorMixer.GetColor(DayIndexToAdapt, GroupIndexToAdapt, ColorIdx.Orange))
                    Case "B"c
                        ColorIndexToAdapt = ColorIdx.Blue
                        wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.Color = clColor.GetSpreadsheetGearColor(clColorMixer.GetColor(DayIndexToAdapt, GroupIndexToAdapt, ColorIdx.Blue))
                    Case "P"c
                        ColorIndexToAdapt = ColorIdx.Purple
                        wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.Color = clColor.GetSpreadsheetGearColor(clColorMixer.GetColor(DayIndexToAdapt, GroupIndexToAdapt, ColorIdx.Purple))
                    Case "V"c
                        ColorIndexToAdapt = ColorIdx.Black
                        wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.Color = clColor.GetSpreadsheetGearColor(clColorMixer.GetColor(DayIndexToAdapt, GroupIndexToAdapt, ColorIdx.Black))
                    Case "R"c
                        ColorIndexToAdapt = ColorIdx.Red
                        wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.Color = clColor.GetSpreadsheetGearColor(clColorMixer.GetColor(DayIndexToAdapt, GroupIndexToAdapt, ColorIdx.Red))
                End Select
            End If
        End If
        '2015-05-07
        If (GroupIndexToAdapt <> 0) Or (DayIndexToAdapt <> 0) Or (ColorIndexToAdapt <> 0) Or AdaptAllFormatting Then
            ' The combined tint is applied when any of the three indexes is nonzero or on a full
            ' restyle; otherwise the row keeps its current background. It runs after the colour
            ' letters, so the final colour mixes all three indexes.
            wsheet.Cells(ActualRow, 1, ActualRow, Maxcol).Interior.Color = clColor.GetSpreadsheetGearColor(clColorMixer.GetColor(DayIndexToAdapt, GroupIndexToAdapt, ColorIndexToAdapt))
        End If


        ' The style flags read from FreeField are applied cell by cell to the columns keyed in
        ' Coldescs rather than to the whole row.
        For Each mykey As Integer In Coldescs.Keys
            If IsBold Then
                wsheet.Cells(ActualRow, mykey).Font.Strikethrough = True
            End If
            If IsItalic Then
                wsheet.Cells(ActualRow, mykey).Font.Italic = True
            End If
            If IsStrikeOut Then
                wsheet.Cells(ActualRow, mykey).Font.Bold = True
            End If
            If IsUnderline Then
                wsheet.Cells(ActualRow, mykey).Font.Underline = UnderlineStyle.Single
            End If
        Next
        'Now we need to know all the changing colors in the line
        Dim FromColumn As Integer = 0
        ' FromColumn lets a multi-position "Curve" value skip the columns it spans.
        ' NePasToucherLeChantier records that a quantity was missing. posOfEvalQty holds the first
        ' column showing EVALUATED_QUANTITY, or -1 if there is none.
        Dim NePasToucherLeChantier As Boolean = False
        Dim posOfEvalQty As Integer = -1
        ' For each column, in this order: tint, unlock rules, depth relocks, the origin marker and
        ' finally the cell value.
        For Each Columns As Integer In VarInfoOnPosition.Keys
            If Columns >= FromColumn Then
                Dim ColDefiner = VarColsMinutes(VarInfoOnPosition(Columns).ColumnID)
                If VarInfoOnPosition(Columns).ColumnID = "EVALUATED_QUANTITY" AndAlso posOfEvalQty = -1 Then posOfEvalQty = Columns
                Dim FormatDefiner As ColumnDefiner = ColDefiner
                ' When a column names an existing ProgressField, its format type, defaults and
                ' source table come from that field's definer. The column id and edit rights still
                ' come from ColDefiner.
                If ColDefiner.ProgressField <> "" AndAlso VarColsMinutes.ContainsKey(ColDefiner.ProgressField) Then
                    FormatDefiner = VarColsMinutes(ColDefiner.ProgressField)
                End If
                '2015-03-14 - If color is white we let the theme color (important for dark themes)
                If ColDefiner.BackColor.ToArgb() <> System.Drawing.Color.White.ToArgb() Then
                    ' The row tint is mixed with the column's own back colour through MixColors,
                    ' under the same condition as the row-wide tint.
                    If (DayIndexToAdapt <> 0) OrElse (GroupIndexToAdapt <> 0) OrElse (ColorIndexToAdapt <> 0) OrElse AdaptAllFormatting Then
                        wsheet.Cells(ActualRow, Columns).Interior.Color = clColor.GetSpreadsheetGearColor(clColorMixer.MixColors(clColorMixer.GetColor(DayIndexToAdapt, GroupIndexToAdapt, ColorIndexToAdapt), ColDefiner.BackColor)) '2015-03-14 - new color method
                    End If
                End If

                ' Quantity columns open for editing only on set kinds and base-head kinds, never
                ' on normal or plain base rows. Hosting-oriented columns open on base kinds only.
                If QuantityReps.Contains(ColDefiner.ColumnId) Then
                    If ColDefiner.AllowEntryForEditing = 1 AndAlso (TypeOfRow = KindOfRow.CollapsedSet OrElse TypeOfRow = KindOfRow.CollapsedSetFromBase OrElse TypeOfRow = KindOfRow.FirstRowFromBase OrElse TypeOfRow = KindOfRow.ExpandedRowFromBase) Then
                        If AllowedToEdit Then wsheet.Cells(ActualRow, Columns).Locked = False
                        wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Black
                    End If
                ElseIf ColDefiner.IsHostingOriented Then
                    If ColDefiner.AllowEntryForEditing = 1 Then
                        If TypeOfRow = KindOfRow.CollapsedSetFromBase OrElse TypeOfRow = KindOfRow.FirstRowFromBase OrElse TypeOfRow = KindOfRow.ExpandedRowFromBase Then
                            If AllowedToEdit Then wsheet.Cells(ActualRow, Columns).Locked = False
                            wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Black
                        End If
                    End If
                Else
                    ' QuantityRep and QuantityPerUnit follow the quantity rule above.
                    ' ReferenceToInternalArticle and SetDepth open only on base kinds, not on a
                    ' plain CollapsedSet.
                    Select Case ColDefiner.ColumnId
                        Case QuantityRep, "QuantityPerUnit"
                            If ColDefiner.AllowEntryForEditing = 1 AndAlso (TypeOfRow = KindOfRow.CollapsedSet OrElse TypeOfRow = KindOfRow.CollapsedSetFromBase OrElse TypeOfRow = KindOfRow.FirstRowFromBase OrElse TypeOfRow = KindOfRow.ExpandedRowFromBase) Then
                                If AllowedToEdit Then wsheet.Cells(ActualRow, Columns).Locked = False
                                wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Black
                            End If
                        Case "ReferenceToInternalArticle", "SetDepth"
                            If ColDefiner.AllowEntryForEditing = 1 AndAlso (TypeOfRow = KindOfRow.CollapsedSetFromBase OrElse TypeOfRow = KindOfRow.FirstRowFromBase OrElse TypeOfRow = KindOfRow.ExpandedRowFromBase) Then

                                If AllowedToEdit Then wsheet.Cells(ActualRow, Columns).Locked = False
                                wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Black
                            End If
                    End Select

                End If

                ' A second unlock pass runs by row kind. Normal rows open forced columns and
                ' SumGroupsKind 5 columns. Collapsed sets open SumGroupsKind 4 or 5 columns.
                ' Expanded base group headers open only some columns, and only when SumGroupsKind
                ' is 5. ReferenceToInternalArticle is never opened in this pass.
                Select Case TypeOfRow
                    Case KindOfRow.NormalRow
                        'Things are visible
                        'check if it's not in a group
                        If estimate.IsForcedFieldAll(ColDefiner, True) OrElse (ColDefiner.SumGroupsKind = 5 AndAlso ColDefiner.AllowEntryForEditing = 1) Then
                            Select Case ColDefiner.ColumnId
                                Case "ReferenceToInternalArticle"
                                Case Else
                                    If AllowedToEdit Then wsheet.Cells(ActualRow, Columns).Locked = False
                                    wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Black
                            End Select
                        End If
                    Case KindOfRow.CollapsedSet
                        ' On a collapsed set, a forced field stays locked unless the row is also a
                        ' group header.
                        If (ColDefiner.SumGroupsKind = 4 OrElse ColDefiner.SumGroupsKind = 5) AndAlso ColDefiner.AllowEntryForEditing = 1 AndAlso (IsGroupHeader = 1 OrElse Not estimate.IsForcedFieldAll(ColDefiner, True)) Then
                            Select Case ColDefiner.ColumnId
                                Case "ReferenceToInternalArticle"
                                Case Else
                                    If AllowedToEdit Then wsheet.Cells(ActualRow, Columns).Locked = False
                                    wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Black
                            End Select
                        End If
                    Case KindOfRow.CollapsedGroupHeaderFromBase
                        If ColDefiner.IsHostingOriented Then
                            If ColDefiner.SumGroupsKind = 5 AndAlso ColDefiner.AllowEntryForEditing = 1 Then
                                If AllowedToEdit Then wsheet.Cells(ActualRow, Columns).Locked = False
                            End If
                            wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Black
                        Else
                            Select Case ColDefiner.ColumnId
                                Case QuantityRep, "QuantityPerUnit", "SetDepth", "ReferenceToInternalArticle"
                                    If ColDefiner.SumGroupsKind = 5 AndAlso ColDefiner.AllowEntryForEditing = 1 Then
                                        If AllowedToEdit Then wsheet.Cells(ActualRow, Columns).Locked = False
                                    End If
                                    wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Black
                            End Select
                        End If

                End Select

                ' The DepthField relocks run after all unlocks, so they win. On plain base rows,
                ' quantity, SetDepth, reference and hosting-oriented columns stay locked. On base
                ' heads, forced columns and columns with a FieldBehavior stay locked.
                If estimate.EditingOptions.GetFlag(clEditingOptions.FL.DepthField) = True Then
                    If TypeOfRow = KindOfRow.RowFromBase Then
                        Select Case ColDefiner.ColumnId
                            Case QuantityRep, "SetDepth"
                                wsheet.Cells(ActualRow, Columns).Locked = True
                                wsheet.Cells(ActualRow, Columns).Font.Color = Colors.DarkBlue
                            Case "ReferenceToInternalArticle"
                                wsheet.Cells(ActualRow, Columns).Locked = True
                            Case Else
                                If ColDefiner.IsHostingOriented Then
                                    wsheet.Cells(ActualRow, Columns).Locked = True
                                    wsheet.Cells(ActualRow, Columns).Font.Color = Colors.DarkBlue
                                End If
                        End Select
                    End If
                    If TypeOfRow = KindOfRow.FirstRowFromBase OrElse
                       TypeOfRow = KindOfRow.CollapsedSetFromBase OrElse
                       TypeOfRow = KindOfRow.CollapsedGroupHeaderFromBase Then

                        If estimate.IsForcedFieldAll(ColDefiner, True) OrElse ColDefiner.FieldBehavior <> "" Then
                            wsheet.Cells(ActualRow, Columns).Locked = True
                            wsheet.Cells(ActualRow, Columns).Font.Color = Colors.DarkBlue
                        End If
                    End If
                End If

                ' The column 0 background marks where the row comes from, in this priority: other
                ' user, then parent, then child. Otherwise it is left as is.
                If IsFromOtherUser Then
                    wsheet.Cells(ActualRow, 0, ActualRow, 0).Interior.Color = Colors.Orange
                ElseIf IsParent Then
                    wsheet.Cells(ActualRow, 0, ActualRow, 0).Interior.Color = Colors.Salmon
                ElseIf IsChild Then
                    wsheet.Cells(ActualRow, 0, ActualRow, 0).Interior.Color = Colors.Pink
                End If

                ' LineNumber in a column before FirstSysCol always displays 0 on a plain base row.
                If ColDefiner.ColumnId = "LineNumber" AndAlso Columns < FirstSysCol AndAlso TypeOfRow = KindOfRow.RowFromBase Then
                    Cells.SetNumber(ActualRow, Columns, 0.0)

                ElseIf Fields.ContainsKey(ColDefiner.ColumnId) Then
                    ' A Nothing value shows 0 in database-view header rows for header-capable
                    ' columns, an empty cell for dates, and the not-available symbol otherwise. A
                    ' missing quantity also flags the evaluated-quantity column for later.
                    If Fields(ColDefiner.ColumnId)(RowId) Is Nothing Then
                        If LineNumber = 0 AndAlso ActualViewType = ViewType.Database AndAlso ColDefiner.AllowedInHeadersAndWBS Then
                            Cells.SetNumber(ActualRow, Columns, 0.0)
                        Else
                            If FormatDefiner.FieldFormat = FieldFormat.TypeDate Then
                                Cells.SetText(ActualRow, Columns, "")
                            Else
                                Cells.SetText(ActualRow, Columns, My.Resources.Resources.General_SymbolNA)
                                If estimate.mustHandleEvaluatedQuantity AndAlso ColDefiner.ColumnId = "Quantity" OrElse ColDefiner.ColumnId = QuantityRep Then NePasToucherLeChantier = True
                            End If
                        End If
                    Else
                        ' Values are written by the format definer's type; a format not listed
                        ' here writes nothing to the cell.
                        Select Case FormatDefiner.FieldFormat
                            Case FieldFormat.TypeMultiCriteria
                                Cells.SetText(ActualRow, Columns, Fields(ColDefiner.ColumnId)(RowId).ToString)
                            Case FieldFormat.TypeDate
                                ' In database view, header rows (LineNumber 0) show no date in
                                ' header-capable columns.
                                If LineNumber = 0 AndAlso ActualViewType = ViewType.Database AndAlso ColDefiner.AllowedInHeadersAndWBS Then
                                    Cells.SetText(ActualRow, Columns, "")
                                Else
                                    '2020-04-03
                                    Try
                                        ' Any failure in this block is caught and shows "#Error".
                                        ' A year of 1900 shows an empty cell and 1901 shows
                                        ' "#Error". Other dates are written as OLE Automation
                                        ' serial numbers, so the sheet's date format applies.
                                        Dim MyDate As Date = Fields(ColDefiner.ColumnId)(RowId)
                                        Dim myInt As Double
                                        If MyDate.Year = 1900 Then
                                            Cells.SetText(ActualRow, Columns, "")
                                        ElseIf MyDate.Year = 1901 Then
                                            Cells.SetText(ActualRow, Columns, "#Error")
                                        Else
                                            myInt = MyDate.ToOADate
                                            Cells.SetNumber(ActualRow, Columns, myInt)
                                        End If
                                        ' This rule covers WBS columns (in ColWBSFields, with bit
                                        ' 16 of AllowEntryDef set, and with the row's task
                                        ' loaded). A row without its own date falls back to the
                                        ' task's WBS header value, converted from a Julian day. A
                                        ' row with its own date is shown in red.
                                        If ColWBSFields.ContainsKey(Columns) AndAlso (ColDefiner.AllowEntryDef And 16) <> 0 AndAlso TasksLoaded.ContainsKey(Fields("TaskIndex")(RowId)) Then
                                            If MyDate.Year = 1900 Then
                                                If TasksLoaded(Fields("TaskIndex")(RowId)).WBSHeaderFields.ContainsKey(ColDefiner.ColumnId) Then
                                                    MyDate = Common.DateTimeFromJulianDay(TasksLoaded(Fields("TaskIndex")(RowId)).WBSHeaderFields(ColDefiner.ColumnId), 0)
                                                    If MyDate.Year <> 1900 Then
                                                        If MyDate.Year = 1901 Then
                                                            Cells.SetText(ActualRow, Columns, "#Error")
                                                        Else
                                                            myInt = MyDate.ToOADate
                                                            Cells.SetNumber(ActualRow, Columns, myInt)
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Red
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Cells.SetText(ActualRow, Columns, "#Error")
                                    End Try

                                End If

                            Case FieldFormat.TypeCurrency, FieldFormat.TypeNumeric, FieldFormat.FldInteger
                                If LineNumber = 0 AndAlso ActualViewType = ViewType.Database AndAlso ColDefiner.AllowedInHeadersAndWBS Then
                                    Cells.SetNumber(ActualRow, Columns, 0.0)
                                Else
                                    ' When the column has a take-forced companion field and the
                                    ' value is 0, the companion decides: 1 writes the text "0",
                                    ' and anything else writes the number 0.
                                    Dim TakeForcedField As String = estimate.GetTakeForcedField(ColDefiner)
                                    If TakeForcedField <> "" AndAlso Fields(ColDefiner.ColumnId)(RowId) = 0 Then
                                        If Fields(TakeForcedField)(RowId) = 1 Then
                                            Cells.SetText(ActualRow, Columns, "0")
                                        Else
                                            Cells.SetNumber(ActualRow, Columns, 0.0)
                                        End If
                                    Else
                                        ' A nonzero default equal to the value is hidden when
                                        ' defaults are not shown or on header rows. Example:
                                        ' default 1, value 1 and ShowDefaultValue 0 give an empty
                                        ' cell. A zero default is never hidden here.
                                        If (FormatDefiner.ShowDefaultValue = 0 Or LineNumber = 0) AndAlso FormatDefiner.DefaultValueNumericField <> 0.0 AndAlso FormatDefiner.DefaultValueNumericField = Fields(ColDefiner.ColumnId)(RowId) Then
                                            Cells.SetText(ActualRow, Columns, "")
                                        Else

                                            Dim myDoubble As Object = Nothing
                                            ' ClMinutes fields hold either a Double or a
                                            ' dictionary keyed by position, and the cell's
                                            ' Position picks the entry. A missing position reads
                                            ' as 0: {0: 5.0, 2: 3.0} at position 1 gives 0.0.
                                            If FormatDefiner.FromWhichTable = FromWhichTableEnum.ClMinutes Then
                                                If TypeOf (Fields(ColDefiner.ColumnId)(RowId)) Is Double Then
                                                    myDoubble = Fields(ColDefiner.ColumnId)(RowId)
                                                Else
                                                    Dim objDictPos As Dictionary(Of Integer, Object) = Fields(ColDefiner.ColumnId)(RowId)
                                                    If objDictPos.ContainsKey(VarInfoOnPosition(Columns).Position) Then
                                                        myDoubble = objDictPos(VarInfoOnPosition(Columns).Position)
                                                    Else
                                                        myDoubble = 0.0
                                                    End If
                                                End If
                                            Else
                                                myDoubble = Fields(ColDefiner.ColumnId)(RowId)
                                            End If


                                            ' A "Curve" value clears, locks and greys
                                            ' NrOfPositions cells starting here. FromColumn then
                                            ' makes the loop skip keys below Columns +
                                            ' NrOfPositions. Example: column 10 with 4 positions
                                            ' greys columns 10 to 13 and resumes at 14.
                                            If myDoubble.ToString = "Curve" Then
                                                wsheet.Cells(ActualRow, Columns, ActualRow, Columns + ColDefiner.NrOfPositions - 1).ClearContents()
                                                wsheet.Cells(ActualRow, Columns, ActualRow, Columns + ColDefiner.NrOfPositions - 1).Locked = True
                                                wsheet.Cells(ActualRow, Columns, ActualRow, Columns + ColDefiner.NrOfPositions - 1).Interior.Color = Colors.Gray
                                                FromColumn = Columns + ColDefiner.NrOfPositions
                                            ElseIf myDoubble >= 1.0E+40 OrElse myDoubble <= -1.0E+40 Then
                                                ' Magnitudes of 1E40 or more, and NaN below, show
                                                ' the error symbol instead of a number.
                                                Cells.SetText(ActualRow, Columns, My.Resources.Resources.General_SymbolError)
                                            ElseIf Double.IsNaN(myDoubble) Then
                                                Cells.SetText(ActualRow, Columns, My.Resources.Resources.General_SymbolError)
                                            ElseIf myDoubble = 0 AndAlso FormatDefiner.ShowDefaultValue = 0 AndAlso FormatDefiner.DefaultValueNumericField <> 0.0 Then
                                                ' Zero is written as the text "0" when a nonzero
                                                ' default is hidden, so it is not mistaken for a
                                                ' blank default cell.
                                                Cells.SetText(ActualRow, Columns, "0")
                                            Else
                                                Cells.SetNumber(ActualRow, Columns, myDoubble)
                                            End If

                                            ' This is the same WBS rule as for dates. A value
                                            ' equal to the column default is replaced by the
                                            ' task's header value, and any other value is shown in
                                            ' red.
                                            If ColWBSFields.ContainsKey(Columns) AndAlso (ColDefiner.AllowEntryDef And 16) <> 0 AndAlso TasksLoaded.ContainsKey(Fields("TaskIndex")(RowId)) Then
                                                If myDoubble = ColDefiner.DefaultValueNumericField Then
                                                    If TasksLoaded(Fields("TaskIndex")(RowId)).WBSHeaderFields.ContainsKey(ColDefiner.ColumnId) Then
                                                        Cells.SetNumber(ActualRow, Columns, TasksLoaded(Fields("TaskIndex")(RowId)).WBSHeaderFields(ColDefiner.ColumnId))
                                                    End If
                                                Else
                                                    wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Red
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Case FieldFormat.TypeComplexText, FieldFormat.TypeText
                                If LineNumber = 0 AndAlso ActualViewType = ViewType.Database AndAlso ColDefiner.AllowedInHeadersAndWBS Then
                                    Cells.SetText(ActualRow, Columns, "")
                                Else
                                    ' A "<Multi>" TaskInGantt value shows the localized multiple
                                    ' label, in red when the estimate uses task-level Gantt.
                                    If FormatDefiner.ColumnId = "TaskInGantt" AndAlso Fields(ColDefiner.ColumnId)(RowId).ToString = "<Multi>" Then
                                        Cells.SetText(ActualRow, Columns, My.Resources.Resources.Gantt_Multiple)
                                        If estimate.GanttFeature = Estimate.EGantt.Task Then wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Red
                                    Else
                                        Dim EqualsDefaultValue As Boolean = False
                                        ' Only ListCob text fields are compared with their
                                        ' default. AdaptVirtualFields first transforms a one-entry
                                        ' copy of the value, and the first value of that copy is
                                        ' then compared with DefaultValueTextField.
                                        Select Case FormatDefiner.FromWhichTable
                                            Case FromWhichTableEnum.ListCob
                                                If (FormatDefiner.ShowDefaultValue = 0 Or LineNumber = 0) AndAlso FormatDefiner.DefaultValueTextField <> "" Then
                                                    Dim tmpParam As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                                                    tmpParam.Add(ColDefiner.ColumnId, Fields(ColDefiner.ColumnId)(RowId).ToString)
                                                    estimate.AdaptVirtualFields(tmpParam, "")
                                                    If tmpParam.Values(0).ToString = FormatDefiner.DefaultValueTextField Then
                                                        EqualsDefaultValue = True
                                                    End If
                                                End If
                                        End Select
                                        If EqualsDefaultValue = True Then
                                            ' A text value equal to its default is written as five
                                            ' spaces rather than an empty string.
                                            Cells.SetText(ActualRow, Columns, "     ")
                                        Else
                                            Dim myCellValue As String = Fields(ColDefiner.ColumnId)(RowId).ToString
                                            ' Hyperlinks are created only in columns before
                                            ' FirstSysCol; elsewhere the value is written as plain
                                            ' text.
                                            If Columns < FirstSysCol AndAlso CommonUtility.IsHyperLink(myCellValue) Then
                                                CommonUtility.SetHyperlink(wsheet.Cells(ActualRow, Columns), Fields(ColDefiner.ColumnId)(RowId).ToString)
                                            Else
                                                Cells.SetText(ActualRow, Columns, Fields(ColDefiner.ColumnId)(RowId).ToString)
                                            End If

                                            If ColWBSFields.ContainsKey(Columns) AndAlso (ColDefiner.AllowEntryDef And 16) <> 0 AndAlso TasksLoaded.ContainsKey(Fields("TaskIndex")(RowId)) Then
                                                If myCellValue = ColDefiner.DefaultValueTextField Then
                                                    If TasksLoaded(Fields("TaskIndex")(RowId)).WBSHeaderFields.ContainsKey(ColDefiner.ColumnId) Then
                                                        Cells.SetText(ActualRow, Columns, TasksLoaded(Fields("TaskIndex")(RowId)).WBSHeaderFields(ColDefiner.ColumnId).ToString)
                                                    End If
                                                Else
                                                    wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Red
                                                End If
                                            ElseIf ColDefiner.ColumnId = "TaskInGantt" AndAlso estimate.GanttFeature = Estimate.EGantt.Task AndAlso TasksLoaded.ContainsKey(Fields("TaskIndex")(RowId)) Then
                                                ' With task-level Gantt, an empty TaskInGantt shows
                                                ' the task's own value, and a filled one is marked
                                                ' red.
                                                If myCellValue = "" Then
                                                    Cells.SetText(ActualRow, Columns, TasksLoaded(Fields("TaskIndex")(RowId)).TaskInGantt)
                                                Else
                                                    wsheet.Cells(ActualRow, Columns).Font.Color = Colors.Red
                                                End If
                                            End If
                                        End If

                                    End If

                                End If
                        End Select

                    End If
                End If

            End If

        Next

        ' This runs after the column loop, so it replaces whatever the evaluated-quantity column
        ' received when a quantity was missing.
        If estimate.mustHandleEvaluatedQuantity Then
            If NePasToucherLeChantier AndAlso posOfEvalQty > -1 Then
                Cells.SetText(ActualRow, posOfEvalQty, My.Resources.Resources.General_SymbolNA)
            End If
        End If

        ' Existing comments on the row are removed before the ones stored in NewFreeTextField are
        ' shown again, so repeated renders leave no stale notes.
        wsheet.Cells(ActualRow, 0).EntireRow.ClearComments()

        ' Comments are kept as a serialized string. Each key maps to a field mnemonic and an
        ' optional position offset.
        If (Fields("NewFreeTextField")(RowId) <> "") Then
            Dim myComment As Comments = Comments.DeSerialize(Fields("NewFreeTextField")(RowId))
            'DisplayComments
            For Each aComment As String In myComment.MyComments.Keys
                Dim fieldName As String = estimate.GetFieldMnemonic(aComment)
                Dim forcedPos As Integer = estimate.GetPosition(aComment)
                If VarColsMinutes.ContainsKey(fieldName) Then
                    Dim colDef As ColumnDefiner = VarColsMinutes(fieldName)
                    ' Comments for fields without a column position are skipped. A positive forced
                    ' position shifts the target cell by that offset; a field at column 8 with
                    ' offset 2 lands in column 10.
                    If colDef.PositionOfField > 0 Then
                        If forcedPos > 0 Then
                            myComment.DisplayComment(aComment, wsheet.Cells(ActualRow, colDef.PositionOfField + forcedPos))
                        Else
                            myComment.DisplayComment(aComment, wsheet.Cells(ActualRow, colDef.PositionOfField))
                        End If
                    End If
                End If
            Next

        End If

    End Sub

End Class

End Namespace
