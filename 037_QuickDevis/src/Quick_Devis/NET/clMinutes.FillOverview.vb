' Publishes the data of the row selected in the minutes sheet into the defined names of a second,
' bottom workbook, so that an overview layout there can show it. FillOverview reads the selection
' of wbView and the cells of wsheet. It writes each result as a constant formula into the RefersTo
' of names formed from a prefix (VALUE_, HEADINGVALUE_, BOTTOMVALUE_, HEADINGOFGROUP_,
' HEADINGOFSET_) and a column ID. VarInfoOnPosition maps sheet columns to IDs, and VarColsMinutes
' gives each column's visibility and summing rules. Group and set headings are found by walking
' the IsGroupHeader and SetDepth columns up and down from the selection, while top and bottom rows
' come from getthetopRow and getthebottomRow. The estimate object supplies evaluated quantities,
' caches the last WBS quantity and finally pushes its global variables into the same workbook.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Advanced.Cells
Imports QDAPI
Imports MelneRia.SpreadSheetUtil

Imports System.Drawing.Drawing2D
Imports MelneRia
Imports System.Data.Common
Imports LorsaTro.Common
Imports Elegant.Ui

Namespace Quick_Devis.NET
Partial Public Class clMinutes
   Implements IEditColumns


#Region "Overview management"

   ''' <summary>
   ''' Only names that exist in the bottom workbook are written, so a layout chooses what it shows
   ''' by defining names, and an absent name is skipped without error. Text results are written as
   ''' quoted literals with embedded quotes doubled and numbers as bare constants. "~" marks a value
   ''' that cannot be shown for a multi-row selection, and empty text blanks a column hidden by
   ''' IsVisibleRelatedToProgress.
   ''' </summary>
   Friend Sub FillOverview()
      If wbViewBottom IsNot Nothing Then

         ' Everything inside this With addresses the bottom workbook's name collection; the code
         ' relies on .Item(name) being Nothing when the layout has not defined that name.
         With wbViewBottom.ActiveWorkbook.Names
            Try
               ' Only the first row of a multi-row selection is used as the reference row;
               ' RowCount is checked separately wherever values from several rows are combined.
               Dim index As Integer = wbView.RangeSelection.Row
               ' Row 1 is not treated as data, so a selection starting there falls to the reset
               ' branch further down, provided the overview setting is on.
               If estimate.MyAPI.MainSettings.OverviewInMinutes And index >= 2 Then
                  ' Column 1001 holds a code read as text; it is used further down only when it
                  ' has exactly 24 characters, to get the WBS evaluated quantity.
                  Dim wbvCode As String = wsheet.Cells(index, 1001).Text
                  ' Zero means the top or bottom row has not been looked up yet. They are computed
                  ' by the first column that needs them and then reused, while a lookup that
                  ' returns zero is retried by later columns.
                  Dim mTopValueRow As Integer = 0
                  Dim mBottomValueRow As Integer = 0
                  Dim mAtLeastOneSet As Boolean = False
                  Dim mAtLeastOneGroup As Boolean = False
                  Dim mRealDepthOfSetNeeded As Boolean = False
                  Dim mRealDepthOfSet As Integer = 0
                  ' Stays 1 unless a set header is found and its variables evaluate to a non-zero
                  ' quantity.
                  Dim mEvaluatedQuantity As Double = 1
                  ' Column positions found by ColumnID further down; zero means the column is not
                  ' in the layout, which changes how groups and sets are resolved.
                  Dim SetDepthColPos As Integer = 0
                  Dim RefToIntColPos As Integer = 0
                  Dim LineNumberColPos As Integer = 0
                  Dim SetVariableColPos As Integer = 0
                  Dim GroupColPos As Integer = 0
                  Dim IsInsideASetIsNA As Boolean = False
                  Dim strIsNA As String = ""
                  Dim mAtLeastOneGroupIsNA As Boolean = False
                  ' Positions from FirstSysCol through 1010 are skipped here and in every later
                  ' column loop, so only columns below FirstSysCol or above 1010 feed the names.
                  For Each ci In VarInfoOnPosition.Keys
                     If ci < FirstSysCol Or ci > 1010 Then
                        Dim colId As String = VarInfoOnPosition(ci).ColumnID
                        If .Item("VALUE_" & colId) IsNot Nothing AndAlso VarColsMinutes.ContainsKey(colId) Then
                           If VarColsMinutes(colId).IsVisibleRelatedToProgress(True) Then
                              If wsheet.Cells(index, ci).ValueType = SpreadsheetGear.ValueType.Number Then
                                 ' With several rows selected on a column that is not
                                 ' WBS-oriented, numbers are combined only for NeedsSum or
                                 ' quantity columns. Any other numeric column shows "~" because no
                                 ' single value stands for the rows.
                                 If wbView.RangeSelection.RowCount > 1 And Not VarColsMinutes(colId).IsWBSOriented(False) Then
                                    If VarColsMinutes(colId).NeedsSum OrElse VarColsMinutes(colId).ColumnId = "Quantity" OrElse VarColsMinutes(colId).ColumnId = QuantityRep Then
                                       Dim vLine As Double = 0
                                       ' Sums the column over every selected row. Example: three
                                       ' rows holding 2, 3 and 5 give =10, but if the middle row
                                       ' held text, the NaN sentinel would stop the loop and the
                                       ' name would get "~".
                                       For nrow As Integer = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                                          If IsNumeric(wsheet.Cells(nrow, ci).Value) = True Then
                                             vLine += wsheet.Cells(nrow, ci).Value
                                          Else
                                             vLine = Double.NaN
                                             Exit For
                                          End If
                                       Next
                                       If Double.IsNaN(vLine) Then
                                          .Item("VALUE_" & colId).RefersTo = "=""~"""
                                       Else
                                          .Item("VALUE_" & colId).RefersTo = "=" & vLine.ToString
                                       End If
                                    Else
                                       .Item("VALUE_" & colId).RefersTo = "=""~"""
                                    End If
                                 Else
                                    ' Single row, or a WBS-oriented column: the reference row's
                                    ' own number is written, even when several rows are selected.
                                    Dim value As Double = wsheet.Cells(index, ci).Value
                                    Dim str As String = value.ToString()
                                    .Item("VALUE_" & colId).RefersTo = "=" & str
                                 End If
                              Else
                                 ' Text on a multi-row selection shows "~" unless the column is
                                 ' WBS-oriented or NeedsSum; in those cases the first row's text
                                 ' is shown.
                                 If wbView.RangeSelection.RowCount > 1 And Not VarColsMinutes(colId).IsWBSOriented(False) And Not VarColsMinutes(colId).NeedsSum Then
                                    .Item("VALUE_" & colId).RefersTo = "=""~"""
                                 Else
                                    Dim str As String = wsheet.Cells(index, ci).Text
                                    ' Text longer than 250 characters is cut so the quoted literal
                                    ' stays within the 255-character limit spreadsheet formulas
                                    ' place on a text constant.
                                    If str.Length > 250 Then
                                       str = str.Substring(0, 250)
                                    End If
                                    ' Doubling each quote keeps the formula valid: a cell reading
                                    ' 10" pipe becomes the formula ="10"" pipe".
                                    str = str.Replace("""", """""")
                                    .Item("VALUE_" & colId).RefersTo = "=""" & str & """"
                                 End If
                              End If
                           Else
                              ' A column hidden for the current progress view still gets empty
                              ' text, so an overview cell that refers to the name shows nothing
                              ' rather than the value left from an earlier selection.
                              .Item("VALUE_" & colId).RefersTo = "=""" & """"
                           End If
                        End If
                        ' HEADINGVALUE_ names take the column's value from the row that
                        ' getthetopRow gives for the selected row's 24-character code. Any other
                        ' code length, no top row or a hidden column gives empty text.
                        If .Item("HEADINGVALUE_" & colId) IsNot Nothing AndAlso VarColsMinutes.ContainsKey(colId) Then
                           Dim vtCode As String = wsheet.Cells(index, 1001).Text
                           If vtCode.Length = 24 Then
                              If mTopValueRow = 0 Then
                                 mTopValueRow = getthetopRow(vtCode, index)
                              End If
                              If mTopValueRow > 0 Then
                                 If VarColsMinutes(colId).IsVisibleRelatedToProgress(True) Then
                                    ' An error cell is shown as the text #N/A rather than as an
                                    ' error value, so formulas that read the name get a string.
                                    If wsheet.Cells(mTopValueRow, ci).ValueType = SpreadsheetGear.ValueType.Error Then
                                       .Item("HEADINGVALUE_" & colId).RefersTo = "=""#N/A"""
                                    ElseIf wsheet.Cells(mTopValueRow, ci).ValueType = SpreadsheetGear.ValueType.Number Then
                                       Dim value As Double = wsheet.Cells(mTopValueRow, ci).Value
                                       Dim str As String = value.ToString()
                                       .Item("HEADINGVALUE_" & colId).RefersTo = "=" & str
                                    Else
                                       Dim str As String = wsheet.Cells(mTopValueRow, ci).Text
                                       If str.Length > 250 Then
                                          str = str.Substring(0, 250)
                                       End If
                                       str = str.Replace("""", """""")
                                       .Item("HEADINGVALUE_" & colId).RefersTo = "=""" & str & """"
                                    End If
                                 Else
                                    .Item("HEADINGVALUE_" & colId).RefersTo = "=""" & """"
                                 End If
                              Else
                                 .Item("HEADINGVALUE_" & colId).RefersTo = "=""" & """"
                              End If
                           Else
                              .Item("HEADINGVALUE_" & colId).RefersTo = "=""" & """"
                           End If
                        End If
                        ' BOTTOMVALUE_ follows the same rules as HEADINGVALUE_ but reads the row
                        ' returned by getthebottomRow.
                        If .Item("BOTTOMVALUE_" & colId) IsNot Nothing AndAlso VarColsMinutes.ContainsKey(colId) Then
                           Dim vtCode As String = wsheet.Cells(index, 1001).Text
                           If vtCode.Length = 24 Then
                              If mBottomValueRow = 0 Then
                                 mBottomValueRow = getthebottomRow(vtCode, index)
                              End If
                              If mBottomValueRow > 0 Then
                                 If VarColsMinutes(colId).IsVisibleRelatedToProgress(True) Then
                                    If wsheet.Cells(mBottomValueRow, ci).ValueType = SpreadsheetGear.ValueType.Error Then
                                       .Item("BOTTOMVALUE_" & colId).RefersTo = "=""#N/A"""
                                    ElseIf wsheet.Cells(mBottomValueRow, ci).ValueType = SpreadsheetGear.ValueType.Number Then
                                       Dim value As Double = wsheet.Cells(mBottomValueRow, ci).Value
                                       Dim str As String = value.ToString()
                                       .Item("BOTTOMVALUE_" & colId).RefersTo = "=" & str
                                    Else
                                       Dim str As String = wsheet.Cells(mBottomValueRow, ci).Text
                                       If str.Length > 250 Then
                                          str = str.Substring(0, 250)
                                       End If
                                       str = str.Replace("""", """""")
                                       .Item("BOTTOMVALUE_" & colId).RefersTo = "=""" & str & """"
                                    End If
                                 Else
                                    .Item("BOTTOMVALUE_" & colId).RefersTo = "=""" & """"
                                 End If
                              Else
                                 .Item("BOTTOMVALUE_" & colId).RefersTo = "=""" & """"
                              End If
                           Else
                              .Item("BOTTOMVALUE_" & colId).RefersTo = "=""" & """"
                           End If
                        End If
                        ' Records whether the layout defines any set or group heading name for a
                        ' column that passes the position filter; these flags decide whether the
                        ' structure scans below run at all.
                        If Not mAtLeastOneSet Then
                           If .Item("HEADINGOFSET_" & colId) IsNot Nothing Then
                              mAtLeastOneSet = True
                           End If
                        End If
                        If Not mAtLeastOneGroup Then
                           If .Item("HEADINGOFGROUP_" & colId) IsNot Nothing Then
                              mAtLeastOneGroup = True
                           End If
                        End If
                     End If
                  Next

                  ' The indicator and quantity names also need set or group resolution, even when
                  ' no heading name for a column exists.
                  If .Item("VALUE_InsideASet") IsNot Nothing Then
                     mAtLeastOneSet = True
                  End If

                  If .Item("VALUE_QuantityForEvaluationSet") IsNot Nothing Then
                     mAtLeastOneSet = True
                  End If

                  ' VALUE_RealDepthOfSet additionally turns on the walk above the set header that
                  ' measures how many levels the set is nested.
                  If .Item("VALUE_RealDepthOfSet") IsNot Nothing Then
                     mAtLeastOneSet = True
                     mRealDepthOfSetNeeded = True
                  End If

                  If .Item("VALUE_InsideAGroup") IsNot Nothing Then
                     mAtLeastOneGroup = True
                  End If

                  ' Looks up the structural columns by ColumnID under the same position filter;
                  ' any column not found keeps position zero.
                  If mAtLeastOneSet Or mAtLeastOneGroup Then
                     For Each spi In VarInfoOnPosition
                        If spi.Key < FirstSysCol Or spi.Key > 1010 Then
                           If spi.Value.ColumnID = "SetDepth" Then
                              SetDepthColPos = spi.Key
                           ElseIf spi.Value.ColumnID = "ReferenceToInternalArticle" Then
                              RefToIntColPos = spi.Key
                           ElseIf spi.Value.ColumnID = "LineNumber" Then
                              LineNumberColPos = spi.Key
                           ElseIf spi.Value.ColumnID = "VARIABLES_FOR_SETS" Then
                              SetVariableColPos = spi.Key
                           ElseIf spi.Value.ColumnID = "IsGroupHeader" Then
                              GroupColPos = spi.Key
                           End If
                        End If
                     Next
                  End If

                  ' True means the selected row is treated as not inside a resolvable group: group
                  ' headings then get "~" and VALUE_InsideAGroup gets 0. It starts as False only
                  ' when the layout asks for group data.
                  Dim mCanUseGetGroupTitle As Boolean = True

                  If mAtLeastOneGroup Then
                     mCanUseGetGroupTitle = False
                     ' Without an IsGroupHeader column, every group heading name gets an
                     ' explanatory text, and VALUE_InsideAGroup is marked to receive the same
                     ' message at the end.
                     If GroupColPos = 0 Then
                        For Each nmg As SpreadsheetGear.IName In CType(wbViewBottom.ActiveWorkbook.Names, IEnumerable)
                           If nmg.Name.ToUpper.StartsWith("HEADINGOFGROUP_") Then
                              nmg.RefersTo = "=""needs IsGroupHeader in layout!"""
                           ElseIf nmg.Name.ToUpper.StartsWith("VALUE_INSIDEAGROUP") Then
                              mAtLeastOneGroupIsNA = True
                           End If
                        Next
                        mCanUseGetGroupTitle = True
                     Else
                        ' The code treats IsGroupHeader as a marker: 1 on a group's header row, 2
                        ' on its member rows, and zero or less on a row outside any group.
                        Dim mGroupIndicator As Integer = wsheet.Cells(index, GroupColPos).Value
                        If mGroupIndicator > 0 Then
                           Dim mTopOfGroup As Integer = 0
                           Dim mBottomOfGroup As Integer = 0
                           If mGroupIndicator > 0 Then
                              ' Walks up from the selected row while cells hold 2 and stops on the
                              ' first 1 as the group's top. Any other number, or a non-number,
                              ' ends the walk and treats the row as outside a group. Example: rows
                              ' 7 to 10 holding 1, 2, 2, 2 with row 10 selected give a top of 7.
                              For irow As Integer = index To 2 Step -1
                                 If wsheet.Cells(irow, GroupColPos).ValueType = SpreadsheetGear.ValueType.Number Then
                                    If wsheet.Cells(irow, GroupColPos).Value = 1 Then
                                       mTopOfGroup = irow
                                       Exit For
                                    ElseIf wsheet.Cells(irow, GroupColPos).Value <> 2 Then
                                       mCanUseGetGroupTitle = True
                                       Exit For
                                    End If
                                 Else
                                    mCanUseGetGroupTitle = True
                                    Exit For
                                 End If
                              Next
                              If Not mCanUseGetGroupTitle Then
                                 mBottomOfGroup = index
                                 ' Extends the group downward over consecutive cells holding 2.
                                 ' Continuing the example, rows 11 and 12 holding 2 and an empty
                                 ' row 13 give a bottom of 12. The walk never passes row 9999.
                                 For irow As Integer = index + 1 To 9999
                                    If wsheet.Cells(irow, GroupColPos).ValueType = SpreadsheetGear.ValueType.Number Then
                                       If wsheet.Cells(irow, GroupColPos).Value = 2 Then
                                          mBottomOfGroup = irow
                                       Else
                                          Exit For
                                       End If
                                    Else
                                       Exit For
                                    End If
                                 Next
                              End If
                              If Not mCanUseGetGroupTitle Then
                                 ' A walk that reached row 2 without meeting a 1 leaves the top at
                                 ' zero, which also counts as not inside a group.
                                 If mTopOfGroup > 0 Then
                                    If mBottomOfGroup >= mTopOfGroup Then
                                       For Each ci In VarInfoOnPosition.Keys
                                          If ci < FirstSysCol Or ci > 1010 Then
                                             Dim colId As String = VarInfoOnPosition(ci).ColumnID
                                             If .Item("HEADINGOFGROUP_" & colId) IsNot Nothing Then
                                                If VarColsMinutes(colId).IsVisibleRelatedToProgress(True) Then
                                                   ' Descriptive columns copy the header row's text,
                                                   ' and quantity columns copy the header row's number
                                                   ' or NA() when it is not numeric. Every other column
                                                   ' is summed over the whole group, header row
                                                   ' included.
                                                   Select Case colId.ToUpper
                                                      Case "Unit".ToUpper, "Description".ToUpper, "Reference".ToUpper, "Manufacturer".ToUpper, "Family".ToUpper, "UserDefinedField".ToUpper, "VARIABLES_FOR_SETS"
                                                         .Item("HEADINGOFGROUP_" & colId).RefersTo = "=""" & wsheet.Cells(mTopOfGroup, ci).Text.Replace("""", """""") & """"
                                                      Case "Quantity".ToUpper, "QuantityPerUnit".ToUpper, QuantityRep
                                                         If wsheet.Cells(mTopOfGroup, ci).ValueType = SpreadsheetGear.ValueType.Number Then
                                                            .Item("HEADINGOFGROUP_" & colId).RefersTo = "=" & CType(wsheet.Cells(mTopOfGroup, ci).Value, Object).ToString
                                                         Else
                                                            .Item("HEADINGOFGROUP_" & colId).RefersTo = "=NA()"
                                                         End If
                                                      Case Else
                                                         ' Sums from the top row to the bottom row inclusive.
                                                         ' Example: a header of 100 and members of 20 and 30
                                                         ' give =150, while one non-numeric cell makes the
                                                         ' whole result NA().
                                                         Dim value As Double = 0
                                                         Dim mVarNotNumber As Boolean = False
                                                         For jrowGroupLoop As Integer = mTopOfGroup To mBottomOfGroup
                                                            If wsheet.Cells(jrowGroupLoop, ci).ValueType = SpreadsheetGear.ValueType.Number Then
                                                               value += wsheet.Cells(jrowGroupLoop, ci).Value
                                                            Else
                                                               mVarNotNumber = True
                                                               Exit For
                                                            End If
                                                         Next
                                                         If mVarNotNumber Then
                                                            .Item("HEADINGOFGROUP_" & colId).RefersTo = "=NA()"
                                                         Else
                                                            Dim str As String = value.ToString
                                                            .Item("HEADINGOFGROUP_" & colId).RefersTo = "=" & str
                                                         End If
                                                   End Select
                                                Else
                                                   .Item("HEADINGOFGROUP_" & colId).RefersTo = "=""" & """"
                                                End If
                                             End If
                                          End If
                                       Next
                                    Else
                                       mCanUseGetGroupTitle = True
                                    End If
                                 Else
                                    mCanUseGetGroupTitle = True
                                 End If
                              End If
                           Else
                              mCanUseGetGroupTitle = True
                           End If
                        Else
                           mCanUseGetGroupTitle = True
                        End If
                        ' When no group could be resolved, visible group headings show "~" and
                        ' hidden ones show empty text. This branch is not reached when the
                        ' IsGroupHeader column is missing, since those names already hold the
                        ' layout message.
                        If mCanUseGetGroupTitle Then
                           For Each ci In VarInfoOnPosition.Keys
                              If ci < FirstSysCol Or ci > 1010 Then
                                 Dim colId As String = VarInfoOnPosition(ci).ColumnID
                                 If .Item("HEADINGOFGROUP_" & colId) IsNot Nothing Then
                                    If VarColsMinutes(colId).IsVisibleRelatedToProgress(True) Then
                                       .Item("HEADINGOFGROUP_" & colId).RefersTo = "=""~"""
                                    Else
                                       .Item("HEADINGOFGROUP_" & colId).RefersTo = "=""" & """"
                                    End If
                                 End If
                              End If
                           Next
                        End If
                     End If

                  End If

                  ' True means no set header was found for the selected row; it drives both the
                  ' HEADINGOFSET_ fallback below and the 0 or 1 written to VALUE_InsideASet.
                  Dim mCanUseGetSetTitle As Boolean = True

                  If mAtLeastOneSet Then
                     mCanUseGetSetTitle = False
                     ' SetDepth is always required, and in database-of-estimate mode
                     ' ReferenceToInternalArticle and LineNumber are required too. When any is
                     ' missing, every set heading name and VALUE_InsideASet receive a message
                     ' naming the columns to add, and that message is kept for VALUE_InsideASet at
                     ' the end.
                     If SetDepthColPos = 0 OrElse (estimate.DatabaseOfEstimate And (RefToIntColPos = 0 Or LineNumberColPos = 0)) Then
                        For Each nmg As SpreadsheetGear.IName In CType(wbViewBottom.ActiveWorkbook.Names, IEnumerable)
                           If nmg.Name.ToUpper.StartsWith("HEADINGOFSET_") OrElse nmg.Name.ToUpper.StartsWith("VALUE_INSIDEASET") Then
                              Dim strSup As String = ""
                              ' VariablesForSet is named in the message only when the estimate
                              ' handles set variables.
                              If estimate.mustHandleVariablesForSets Then
                                 strSup = ", VariablesForSet"
                              End If
                              Dim strRep As String
                              If estimate.DatabaseOfEstimate = False Then
                                 strRep = "=""needs SetDepth" & strSup & " in layout!"""
                              Else
                                 strRep = "=""needs SetDepth, LineNumber" & strSup & " and ReferenceToArticle in layout!"""
                              End If
                              nmg.RefersTo = strRep
                              If nmg.Name.ToUpper.StartsWith("VALUE_INSIDEASET") Then
                                 strIsNA = strRep
                                 IsInsideASetIsNA = True
                              End If
                           End If
                        Next
                     Else
                        ' A row at depth 1 or less is treated as outside a set. A depth above 1
                        ' makes the nearest qualifying row one level shallower, above it, the set
                        ' header.
                        Dim mCurrentSetDepth As Integer = wsheet.Cells(index, SetDepthColPos).Value
                        Dim mCurrentSetDepthSave As Integer = mCurrentSetDepth
                        Dim mCurrentRefToInt As String = ""
                        Dim mRowOfSet As Integer = 0
                        If mCurrentSetDepth > 1 Then
                           Dim mLineNumber As Integer = 0
                           Dim mTopRow As Integer = -1
                           Dim mRefToIntOfRowOfTop As String
                           ' Upward walk: deeper rows in between are nested content and are passed
                           ' over, the depth may drop only one step at a time, and the walk ends
                           ' at the first row whose depth is exactly one less than the selected
                           ' row's. Example: depths 2, 3, 4, 3 on rows 5 to 8 with row 8 selected
                           ' make row 5 the header.
                           For irow As Integer = index To 2 Step -1
                              If wsheet.Cells(irow, SetDepthColPos).ValueType = SpreadsheetGear.ValueType.Number Then
                                 Dim irowDepth As Integer = wsheet.Cells(irow, SetDepthColPos).Value
                                 mRefToIntOfRowOfTop = ""
                                 ' In database mode the reference is captured on every visited row
                                 ' and the line number only on the selected row. Outside that mode
                                 ' mTopRow stays -1, so the header test below never rejects the
                                 ' header.
                                 If estimate.DatabaseOfEstimate Then
                                    If wsheet.Cells(irow, RefToIntColPos).ValueType = SpreadsheetGear.ValueType.Text Then
                                       mRefToIntOfRowOfTop = wsheet.Cells(irow, RefToIntColPos).Value
                                    End If
                                    If irow = index Then
                                       If wsheet.Cells(irow, LineNumberColPos).ValueType = SpreadsheetGear.ValueType.Number Then
                                          mTopRow = wsheet.Cells(irow, LineNumberColPos).Value
                                       End If
                                    End If
                                 End If
                                 ' A depth of zero or less means the walk left the set without
                                 ' meeting a header.
                                 If irowDepth <= 0 Then
                                    mCanUseGetSetTitle = True
                                    Exit For
                                 ElseIf irowDepth <> mCurrentSetDepthSave AndAlso mCurrentRefToInt <> "" AndAlso mRefToIntOfRowOfTop <> "" Then
                                    mCanUseGetSetTitle = True
                                    Exit For
                                 End If
                                 If irowDepth = mCurrentSetDepth - 1 Then
                                    ' In database mode, a selected row with a positive line number
                                    ' under a header that has a reference is not treated as inside
                                    ' that set.
                                    If mTopRow > 0 AndAlso mRefToIntOfRowOfTop <> "" Then
                                       mCanUseGetSetTitle = True
                                       Exit For
                                    Else
                                       mRowOfSet = irow
                                       mLineNumber = irowDepth
                                       Exit For
                                    End If
                                 ElseIf irowDepth < mCurrentSetDepthSave - 1 Then
                                    mCanUseGetSetTitle = True
                                    Exit For
                                 Else
                                    ' Otherwise the row is nested content at the same or a deeper
                                    ' level; its depth and reference are remembered for the next
                                    ' comparison.
                                    mCurrentSetDepthSave = irowDepth
                                    mCurrentRefToInt = mRefToIntOfRowOfTop
                                 End If
                              Else
                                 mCanUseGetSetTitle = True
                                 Exit For
                              End If
                           Next
                           If Not mCanUseGetSetTitle Then
                              ' RealDepthOfSet counts the header's level together with its
                              ' ancestors. It walks up from the header, following each row exactly
                              ' one level shallower, until a row drops by more than one level or
                              ' reaches depth 0.
                              If mRealDepthOfSetNeeded AndAlso mRowOfSet > 1 Then
                                 Dim mcurRow As Integer = mRowOfSet
                                 Dim mCurLineNumber As Integer = mLineNumber
                                 For irow As Integer = mRowOfSet - 1 To 2 Step -1
                                    Dim irowDepth As Integer = wsheet.Cells(irow, SetDepthColPos).Value
                                    If irowDepth < mCurLineNumber - 1 OrElse irowDepth = 0 Then
                                       Exit For
                                    ElseIf irowDepth = mCurLineNumber - 1 Then
                                       mcurRow = irow
                                    End If
                                    mCurLineNumber = irowDepth
                                 Next
                                 Dim mCurLineNumberOfTop As Integer = wsheet.Cells(mcurRow, SetDepthColPos).Value
                                 ' Example: a header at depth 3 on row 10, rows 9 and 8 at depths
                                 ' 2 and 1, and row 7 at depth 0 give a top depth of 1 and 3 - 1 +
                                 ' 1 = 3.
                                 mRealDepthOfSet = mLineNumber - mCurLineNumberOfTop + 1
                              End If
                           End If
                        Else
                           mCanUseGetSetTitle = True
                        End If
                        ' A walk that ended without meeting a header leaves the row outside any
                        ' set.
                        If mRowOfSet = 0 Then
                           mCanUseGetSetTitle = True
                        End If
                        If Not mCanUseGetSetTitle Then
                           Dim mVarsForSet As String = ""
                           ' Set variables are read only when the header row holds text in the
                           ' VARIABLES_FOR_SETS column; otherwise an empty string is passed for
                           ' evaluation.
                           If wsheet.Cells(mRowOfSet, SetVariableColPos).ValueType = SpreadsheetGear.ValueType.Text Then
                              mVarsForSet = wsheet.Cells(mRowOfSet, SetVariableColPos).Value
                           End If
                           mEvaluatedQuantity = estimate.GetEvaluatedQuantityFromSetVariables(mVarsForSet)
                           ' A zero result is replaced by 1, so VALUE_QuantityForEvaluationSet
                           ' does not report 0 for a resolved set.
                           If mEvaluatedQuantity = 0 Then
                              mEvaluatedQuantity = 1
                           End If
                           Dim mStartLevel As Integer = wsheet.Cells(mRowOfSet, SetDepthColPos).Value
                           ' A header depth below 1 ends the method at once, leaving the remaining
                           ' names and the global variables unwritten.
                           If mStartLevel < 1 Then
                              Exit Sub
                           End If
                           Dim mStartLevelSave As Integer = mStartLevel
                           Dim mEndRow As Integer = mRowOfSet
                           ' Finds the last row of the set: rows after the header belong to it
                           ' while their depth stays above the header's and never jumps more than
                           ' one level deeper than the row before. Example: a header at depth 2 on
                           ' row 5 followed by depths 3, 4, 3, 2 ends the set on row 8.
                           For i As Integer = mRowOfSet + 1 To wsheet.UsedRange.RowCount - 1
                              Dim nivN As Integer = wsheet.Cells(i, SetDepthColPos).Value
                              If nivN > mStartLevelSave + 1 Then
                                 mEndRow = i - 1
                                 Exit For
                              End If
                              If nivN <= mStartLevel Then
                                 mEndRow = i - 1
                                 Exit For
                              End If
                              mStartLevelSave = nivN
                              mEndRow = i
                           Next
                           For Each ci In VarInfoOnPosition.Keys
                              If ci < FirstSysCol Or ci > 1010 Then
                                 Dim colId As String = VarInfoOnPosition(ci).ColumnID
                                 If .Item("HEADINGOFSET_" & colId) IsNot Nothing Then
                                    Dim vc As ColumnDefiner = VarColsMinutes(colId)
                                    If vc.IsVisibleRelatedToProgress(True) Then
                                       Select Case colId.ToUpper
                                          ' Same rules as for group headings, applied to the set
                                          ' header row.
                                          Case "Unit".ToUpper, "Description".ToUpper, "Reference".ToUpper, "Manufacturer".ToUpper, "Family".ToUpper, "UserDefinedField".ToUpper, "VARIABLES_FOR_SETS"
                                             .Item("HEADINGOFSET_" & colId).RefersTo = "=""" & wsheet.Cells(mRowOfSet, ci).Text.Replace("""", """""") & """"
                                          Case "Quantity".ToUpper, "QuantityPerUnit".ToUpper, QuantityRep
                                             If wsheet.Cells(mRowOfSet, ci).ValueType = SpreadsheetGear.ValueType.Number Then
                                                .Item("HEADINGOFSET_" & colId).RefersTo = "=" & CType(wsheet.Cells(mRowOfSet, ci).Value, Object).ToString
                                             Else
                                                .Item("HEADINGOFSET_" & colId).RefersTo = "=NA()"
                                             End If
                                          Case Else
                                             Dim value As Double = 0
                                             Dim mVarNotNumber As Boolean = False
                                             ' The sum runs from the header row to the set's last
                                             ' row inclusive, so the header's own value is part of
                                             ' the total.
                                             For jrowSetLoop As Integer = mRowOfSet To mEndRow
                                                If wsheet.Cells(jrowSetLoop, ci).ValueType = SpreadsheetGear.ValueType.Number Then
                                                   value += wsheet.Cells(jrowSetLoop, ci).Value
                                                Else
                                                   mVarNotNumber = True
                                                   Exit For
                                                End If
                                             Next
                                             If mVarNotNumber Then
                                                .Item("HEADINGOFSET_" & colId).RefersTo = "=NA()"
                                             Else
                                                Dim str As String = value.ToString
                                                .Item("HEADINGOFSET_" & colId).RefersTo = "=" & str
                                             End If
                                       End Select
                                    Else
                                       .Item("HEADINGOFSET_" & colId).RefersTo = "=""" & """"
                                    End If
                                 End If
                              End If
                           Next
                        Else
                           ' Outside a set, set headings fall back to the selected row's top and
                           ' bottom rows, reusing any rows already looked up for HEADINGVALUE_ and
                           ' BOTTOMVALUE_ names.
                           Dim vtCode As String = wsheet.Cells(index, 1001).Text
                           If vtCode.Length = 24 Then
                              If mBottomValueRow = 0 Then
                                 mBottomValueRow = getthebottomRow(vtCode, index)
                              End If
                              If mTopValueRow = 0 Then
                                 mTopValueRow = getthetopRow(vtCode, index)
                              End If
                              For Each ci In VarInfoOnPosition.Keys
                                 If ci < FirstSysCol Or ci > 1010 Then
                                    Dim colId As String = VarInfoOnPosition(ci).ColumnID
                                    If .Item("HEADINGOFSET_" & colId) IsNot Nothing Then
                                       Dim vc As ColumnDefiner = VarColsMinutes(colId)
                                       If vc.IsVisibleRelatedToProgress(True) Then
                                          Select Case colId.ToUpper
                                             Case "Unit".ToUpper, "Description".ToUpper, "Reference".ToUpper, "Manufacturer".ToUpper, "Family".ToUpper, "UserDefinedField".ToUpper, "VARIABLES_FOR_SETS"
                                                ' Descriptive columns take text from the top row; no
                                                ' top row or an error cell gives the text #N/A.
                                                If mTopValueRow <= 0 OrElse wsheet.Cells(mTopValueRow, ci).ValueType = SpreadsheetGear.ValueType.Error Then
                                                   .Item("HEADINGOFSET_" & colId).RefersTo = "=""#N/A"""
                                                Else
                                                   Dim str As String = wsheet.Cells(mTopValueRow, ci).Text
                                                   If str.Length > 250 Then
                                                      str = str.Substring(0, 250)
                                                   End If
                                                   str = str.Replace("""", """""")
                                                   .Item("HEADINGOFSET_" & colId).RefersTo = "=""" & str & """"
                                                End If
                                             Case Else
                                                ' Every other column takes a number from the bottom
                                                ' row; text, an error or no bottom row all give the
                                                ' text #N/A.
                                                If mBottomValueRow <= 0 OrElse wsheet.Cells(mBottomValueRow, ci).ValueType = SpreadsheetGear.ValueType.Error Then
                                                   .Item("HEADINGOFSET_" & colId).RefersTo = "=""#N/A"""
                                                ElseIf wsheet.Cells(mBottomValueRow, ci).ValueType = SpreadsheetGear.ValueType.Number Then
                                                   Dim value As Double = wsheet.Cells(mBottomValueRow, ci).Value
                                                   Dim str As String = value.ToString()
                                                   .Item("HEADINGOFSET_" & colId).RefersTo = "=" & str
                                                Else
                                                   .Item("HEADINGOFSET_" & colId).RefersTo = "=""#N/A"""
                                                End If
                                          End Select
                                       Else
                                          .Item("HEADINGOFSET_" & colId).RefersTo = "=""" & """"
                                       End If
                                    End If
                                 End If
                              Next
                           Else
                              ' Without a 24-character code there is no top or bottom row, so each
                              ' set heading shows #N/A, hidden columns included.
                              For Each ci In VarInfoOnPosition.Keys
                                 If ci < FirstSysCol Or ci > 1010 Then
                                    Dim colId As String = VarInfoOnPosition(ci).ColumnID
                                    If .Item("HEADINGOFSET_" & colId) IsNot Nothing Then
                                       .Item("HEADINGOFSET_" & colId).RefersTo = "=""#N/A"""
                                    End If
                                 End If
                              Next
                           End If
                        End If
                     End If
                  End If

                  ' A missing-column message outranks the computed result; otherwise 1 means a set
                  ' header was found and 0 that none was.
                  If .Item("VALUE_InsideASet") IsNot Nothing Then
                     If IsInsideASetIsNA Then
                        .Item("VALUE_InsideASet").RefersTo = strIsNA
                     ElseIf Not mCanUseGetSetTitle Then
                        .Item("VALUE_InsideASet").RefersTo = "=1"
                     Else
                        .Item("VALUE_InsideASet").RefersTo = "=0"
                     End If
                  End If

                  ' Same order as for sets: the missing IsGroupHeader message first, then 1 for a
                  ' resolved group and 0 otherwise.
                  If .Item("VALUE_InsideAGroup") IsNot Nothing Then
                     If mAtLeastOneGroupIsNA Then
                        .Item("VALUE_InsideAGroup").RefersTo = "=""needs IsGroupHeader in layout!"""
                     ElseIf Not mCanUseGetGroupTitle Then
                        .Item("VALUE_InsideAGroup").RefersTo = "=1"
                     Else
                        .Item("VALUE_InsideAGroup").RefersTo = "=0"
                     End If
                  End If

                  ' Zero unless the ancestor walk ran for a resolved set.
                  If .Item("VALUE_RealDepthOfSet") IsNot Nothing Then
                     .Item("VALUE_RealDepthOfSet").RefersTo = "=" & mRealDepthOfSet.ToString
                  End If

                  If .Item("VALUE_QuantityForEvaluationSet") IsNot Nothing Then
                     .Item("VALUE_QuantityForEvaluationSet").RefersTo = "=" & mEvaluatedQuantity.ToString
                  End If

                  ' The WBS quantity needs the 24-character code; otherwise the name keeps
                  ' whatever it held before.
                  If .Item("VALUE_QuantityForEvaluationWBS") IsNot Nothing Then
                     If wbvCode.Length = 24 Then
                        Dim mEvaluatedQuantityForWBS As Double = 1
                        ' The estimate stores the last code queried and its quantity, so a new
                        ' selection with the same code skips the WBS variable query.
                        If estimate.lastwBVVariablesQueriedForMinutesBottom = wbvCode Then
                           mEvaluatedQuantityForWBS = estimate.lastQEvalGotForMinutesBottom
                        Else
                           With estimate.GetWBSVariablesForBranchOrTask(wbvCode, False, -1, False)
                              For Each vr In .Values
                                 ' The quantity is the value of the WBV_QEVAL variable, matched
                                 ' without regard to case; when no such variable exists it stays
                                 ' 1.
                                 If vr.VarName.ToUpper = "WBV_QEVAL" Then
                                    mEvaluatedQuantityForWBS = vr.Value
                                    Exit For
                                 End If
                              Next
                           End With
                           estimate.lastwBVVariablesQueriedForMinutesBottom = wbvCode
                           estimate.lastQEvalGotForMinutesBottom = mEvaluatedQuantityForWBS
                        End If
                        .Item("VALUE_QuantityForEvaluationWBS").RefersTo = "=" & mEvaluatedQuantityForWBS.ToString
                     End If
                  End If
               ElseIf estimate.MyAPI.MainSettings.OverviewInMinutes Then
                  ' A selection starting on row 1 resets the indicator and depth names to 0, and
                  ' the evaluated quantities too when the estimate handles them; names for columns
                  ' are left unchanged.
                  If estimate.mustHandleEvaluatedQuantity Then
                     If .Item("VALUE_QuantityForEvaluationSet") IsNot Nothing Then
                        .Item("VALUE_QuantityForEvaluationSet").RefersTo = "=0"
                     End If
                     If .Item("VALUE_QuantityForEvaluationWBS") IsNot Nothing Then
                        .Item("VALUE_QuantityForEvaluationWBS").RefersTo = "=0"
                     End If
                  End If
                  If .Item("VALUE_InsideASet") IsNot Nothing Then
                     .Item("VALUE_InsideASet").RefersTo = "=0"
                  End If
                  If .Item("VALUE_InsideAGroup") IsNot Nothing Then
                     .Item("VALUE_InsideAGroup").RefersTo = "=0"
                  End If
                  If .Item("VALUE_RealDepthOfSet") IsNot Nothing Then
                     .Item("VALUE_RealDepthOfSet").RefersTo = "=0"
                  End If
               End If
               ' Runs whenever the bottom workbook exists, even with the overview setting off, so
               ' global variables are filled after the row-specific names.
               estimate.FillWorkBookWithGlobalVariables(wbViewBottom.ActiveWorkbook)
            Catch ex As Exception
               ' Any failure while writing names is passed to MyError, which also skips the
               ' remaining names and the global variables for this call.
               MyError(ex, True)
            End Try
         End With
      End If
   End Sub

#End Region

End Class
End Namespace
