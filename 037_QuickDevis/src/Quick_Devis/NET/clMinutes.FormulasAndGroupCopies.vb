' Handles editing support for the minutes grid: it substitutes local variables into formulas, and
' it spreads edited values from a group header or set start down to the lines below it. It also
' re-adapts rows that reference a changed base article, reports missing reference data, and puts
' custom data on the clipboard. HandleCopyAcrossGroup keeps the fields whose FieldBehavior
' contains "C", finds the group's end with GetLastLineOfGroup and writes each line through
' clUndo.WriteRowInfo. It then passes the last group line to HandleCopyAcrossSet, which does the
' same for "S" fields up to the set's end. HandleForcedPricesInGroup uses the same group range but
' skips lines returned by GetLineNrsReferToBase. All Minutes queries are limited to the estimate's
' current ProgressStatement and the given TaskIndex.
Imports Ixdaza.CommonApi
Imports SpreadsheetGear
Imports MelneRia
Imports SpreadsheetGear.Advanced.Cells
Imports System.Text.RegularExpressions
Imports System.Data.SQLite
Imports Microsoft.VisualBasic.ApplicationServices

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns



    ''' <summary>
    ''' Scans the formula one character at a time and collects each bracketed name. When a "]"
    ''' closes a name that matches a local variable called "WBV_" plus that name, every occurrence
    ''' of "[NAME]" is replaced by the variable's value text, and scanning rewinds to the opening
    ''' bracket. Example: "[QTY]*2" with numeric WBV_QTY = 1.5 and DecimalSeparator "," becomes
    ''' "1,5*2". Names with no matching variable are left in the formula unchanged.
    ''' </summary>
    Private Function AdaptFormulaWithLocalVars(ByVal formula As String, ByVal localVars As Dictionary(Of String, QDAPI.Estimate.WBSVarInfo)) As String
        ' Upper-casing makes the name match case-insensitive, but it also upper-cases all literal
        ' text in the returned formula.
        formula = formula.ToUpper


        Dim i As Integer = 0

        Dim varString As String = ""
        ' Holds the index of the latest "[", so the scan can restart there after a substitution.
        Dim counterOfStartOfVariable As Integer = -1

        While i < formula.Length
            Dim charri As Char = formula.Substring(i, 1).ToUpper

            If charri = "[" Then

                ' A new "[" restarts collection, so any unclosed name before it is dropped.
                counterOfStartOfVariable = i
                varString = "["
            ElseIf charri = "]" Then

                ' A "]" without an open "[" is ignored.
                If varString <> "" Then
                    varString = varString & "]"
                    'vvpElement zoeken die ermee geconverteerd kan worden
                    For Each aWBSVar In localVars.Values
                        'Als we een vvp gevonden hebben waar we het mee kunnen omwisselen hebben we 'm klaar
                        If aWBSVar.VarName.ToUpper = "WBV_" & varString.Replace("[", "").Replace("]", "") Then
                            Dim Replacer As String = ""

                            ' Variable types other than these three leave Replacer empty, so the
                            ' placeholder is removed from the formula.
                            Select Case aWBSVar.VarType
                                Case QDAPI.Estimate.EGlobalVarType.Text
                                    Replacer = aWBSVar.Value.ToString
                                Case QDAPI.Estimate.EGlobalVarType.Numeric
                                    Replacer = aWBSVar.Value.ToString
                                    ' Both "." and "," are mapped to DecimalSeparator, so the
                                    ' number text uses the separator the formulas expect.
                                    If Replacer.Contains(".") Then
                                        Replacer = Replacer.Replace(".", QDAPI.Common.DecimalSeparator)
                                    End If
                                    If Replacer.Contains(",") Then
                                        Replacer = Replacer.Replace(",", QDAPI.Common.DecimalSeparator)
                                    End If
                                Case QDAPI.Estimate.EGlobalVarType.DateTime
                                    ' Dates are written as OLE Automation serial numbers, where
                                    ' the whole part counts days and the fraction gives the time
                                    ' of day.
                                    Replacer = CDate(aWBSVar.Value).ToOADate & ""
                                    If Replacer.Contains(".") Then
                                        Replacer = Replacer.Replace(".", QDAPI.Common.DecimalSeparator)
                                    End If
                                    If Replacer.Contains(",") Then
                                        Replacer = Replacer.Replace(",", QDAPI.Common.DecimalSeparator)
                                    End If
                            End Select

                            ' String.Replace swaps every occurrence of the placeholder at once,
                            ' not only the one just scanned.
                            formula = formula.Replace(varString, Replacer)
                            ' i is set one before the bracket and then incremented at
                            ' continueLoop, so the next character read is the first one of the
                            ' inserted value; the clamp keeps i at 0 or above after the increment.
                            i = counterOfStartOfVariable - 1
                            If i < -1 Then i = -1
                            varString = ""
                            ' GoTo leaves the For Each after the first match; varString is already
                            ' cleared, so the inserted text is read as plain text unless it holds
                            ' a "[".
                            GoTo continueLoop
                        End If
                    Next
                End If


            Else
                ' Characters outside a bracket pair are not collected.
                If varString <> "" Then
                    varString = varString & charri
                End If
            End If

continueLoop:
            i = i + 1
        End While
        Return formula

    End Function

    Private Function GetLastLineOfGroup(ByVal ParentTaskIndex As String, ByVal linenumber As Integer) As Integer
        ' Brings the IsGroupHeader flags in line with the current grouping before they are
        ' queried.
        estimate.MakeIsGroupHeaderConsistent(ParentTaskIndex)
        Dim comm As New SQLiteCommand("Select MIN(Linenumber) as NextLineNr From Minutes " _
                & "where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @TaskIndex AND Linenumber > " _
                & linenumber & " AND IsGroupHeader <> 2", estimate.EstimateConnection)
        comm.Parameters.AddWithValue("@TaskIndex", ParentTaskIndex)
        Dim Tmp As Object = comm.ExecuteScalar
        Dim RetVal As Integer = 0
        ' MIN over no rows comes back as DBNull, which IsNumeric rejects, so the fallback query
        ' runs.
        If IsNumeric(Tmp) Then
            RetVal = CInt(Tmp) - 1
        Else
            comm.CommandText = "Select MAX(Linenumber) as MaxLineNr from Minutes where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @TaskIndex" _
                & " AND Linenumber > " & linenumber & " AND IsGroupHeader = 2"
            Tmp = comm.ExecuteScalar
            ' A result of 0 makes the callers' loops from LineNumber + 1 To 0 run zero times.
            If IsNumeric(Tmp) Then RetVal = CInt(Tmp)
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the line numbers in the inclusive range [minlinenumber, maxlinenumber] that have a
    ''' non-empty ReferenceToInternalArticle.
    ''' </summary>
    Private Function GetLineNrsReferToBase(ByVal taskindex, ByVal minlinenumber, ByVal maxlinenumber) As List(Of Integer)
        Dim comm As New SQLiteCommand("Select LineNumber From Minutes where ProgressStatementItBelongs = " & estimate.ProgressStatement _
                                     & " AND TaskIndex = @TaskIndex AND Linenumber >= @MinLineNumber AND Linenumber <= @MaxLineNumber" _
                                     & " AND ReferenceToInternalArticle <> ''", estimate.EstimateConnection)
        comm.Parameters.AddWithValue("@TaskIndex", taskindex)
        comm.Parameters.AddWithValue("@MinLineNumber", minlinenumber)
        comm.Parameters.AddWithValue("@MaxLineNumber", maxlinenumber)
        Dim Adapt As New SQLiteDataAdapter(comm)
        Dim TmpDt As New DataTable
        Adapt.Fill(TmpDt)

        Dim RetVal As New List(Of Integer)

        For Each drw As DataRow In TmpDt.Rows
            RetVal.Add(CInt(drw.Item("LineNumber")))
        Next


        Return RetVal
    End Function

    ''' <summary>
    ''' Builds a field set that resets the forced price column to 0 and sets the take-forced flag to
    ''' 1 or 0. It writes that set to every group line except those that reference a base article.
    ''' When MinutesGrouped is true, no prompt is shown. Otherwise one of four Yes/No prompts is
    ''' chosen by ForcePrices and by whether ForcedSellingPriceColumnId is given. Returns True only
    ''' if at least one line was written.
    ''' </summary>
    Private Function HandleForcedPricesInGroup(ByVal ForcedSellingPriceColumnId As String, ByVal TakeForcedSellingPriceColumnId As String, ByVal ForcePrices As Boolean,
                                        ByVal TaskIndex As String, ByVal LineNumber As Integer, ByVal Row As Integer) As Boolean
        HandleForcedPricesInGroup = False
        'In case we are modifying a group header
        If ForcedSellingPriceColumnId <> "" Or TakeForcedSellingPriceColumnId <> "" Then
            Dim fields As New Dictionary(Of String, Object)
            If ForcedSellingPriceColumnId <> "" Then fields.Add(ForcedSellingPriceColumnId, 0)
            If TakeForcedSellingPriceColumnId <> "" Then fields.Add(TakeForcedSellingPriceColumnId, If(ForcePrices, 1, 0))
            ' Runs only when the edited row is a group header.
            If wsheet.Cells(Row, ColIsGrouped).Value = 1 Then
                If MinutesGrouped OrElse (ForcePrices AndAlso ((ForcedSellingPriceColumnId <> "" AndAlso MsgBox(My.Resources.Resources.ForceToZeroPrompt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes) _
                                                                OrElse (ForcedSellingPriceColumnId = "" AndAlso MsgBox(My.Resources.Resources.UseForcedPricesPrompt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes))) _
                                                             OrElse (Not ForcePrices AndAlso ((ForcedSellingPriceColumnId <> "" AndAlso MsgBox(My.Resources.Resources.RemoveForcedPricesPrompt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes) _
                                                                OrElse (ForcedSellingPriceColumnId = "" AndAlso MsgBox(My.Resources.Resources.UseCalculatedPricesPrompt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes))) Then
                    'Only perform for lines that do not hold reference to base....
                    Dim GroupLastline As Integer = GetLastLineOfGroup(TaskIndex, LineNumber)
                    ' Lines that reference a base article are excluded and keep their own prices.
                    Dim RowsWithRefToBase As List(Of Integer) = GetLineNrsReferToBase(TaskIndex, LineNumber + 1, GroupLastline)
                    For t As Integer = LineNumber + 1 To GroupLastline
                        If Not RowsWithRefToBase.Contains(t) Then
                            clUndo.WriteRowInfo(fields, TaskIndex, t, False, False, False, False)
                            HandleForcedPricesInGroup = True
                        End If
                    Next
                    ' The warning appears whenever the group holds such lines, even if other lines
                    ' were updated.
                    If Not RowsWithRefToBase.Count = 0 Then
                        MsgBox(My.Resources.Resources.GroupHasReferencesToBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Handles a group. When you change a group, values are written in the lines of the group itself below it. CopyAcrosssets are taken into account also.
    ''' </summary>
    ''' <param name="fields"></param>
    ''' <param name="TaskIndex"></param>
    ''' <param name="LineNumber"></param>
    ''' <param name="Row"></param>
    ''' <returns>True if data are changed in the minutes. False if no changes were made.</returns>
    ''' <remarks></remarks>
    Private Function HandleCopyAcrossGroup(ByVal fields As Dictionary(Of String, Object), ByVal TaskIndex As String, ByVal LineNumber As Integer, ByVal Row As Integer) As Boolean
        ' Returns True if either the group copy or the set copy wrote anything.
        HandleCopyAcrossGroup = False
        Dim Lastline As Integer = 0
        'In case we are modifying a group header
        If wsheet.Cells(Row, ColIsGrouped).Value = 1 Then
            Dim fieldsToCopyAcrossGroup As New Dictionary(Of String, Object)
            For Each Fieldri As String In fields.Keys
                ' Only fields whose FieldBehavior contains "C" are copied down through the group.
                If VarColsMinutes(Fieldri).FieldBehavior.Contains("C") Then
                    fieldsToCopyAcrossGroup.Add(Fieldri, fields(Fieldri))
                End If
            Next
            If fieldsToCopyAcrossGroup.Count > 0 Then
                Lastline = GetLastLineOfGroup(TaskIndex, LineNumber)
                For t As Integer = LineNumber + 1 To Lastline
                    clUndo.WriteRowInfo(fieldsToCopyAcrossGroup, TaskIndex, t, False, False, False, False)
                    HandleCopyAcrossGroup = True
                Next
            End If
        End If
        ' The set copy runs even when the row is not a group header; Lastline is then 0, so the
        ' set starts right after LineNumber.
        If HandleCopyAcrossSet(fields, TaskIndex, LineNumber, Row, Lastline) Then HandleCopyAcrossGroup = True
    End Function

    Private Function HandleCopyAcrossSet(ByVal fields As Dictionary(Of String, Object), ByVal TaskIndex As String, ByVal LineNumber As Integer, ByVal Row As Integer, ByVal LastLineInGroupAlreadyHandled As Integer) As Boolean
        HandleCopyAcrossSet = False
        Dim Lastline As Integer = GetLastAffectedLineInSet(CheckMode.NoAction, TaskIndex, LineNumber, 1)
        'if LastLineInGroupAlreadyHandled > 0 then it means that there was a group header with more than one line in group, 
        'and handled by HandleCopyAcrossGroup. If that is the case we have to take the group as start
        If fields.Count = 1 AndAlso LastLineInGroupAlreadyHandled > 0 Then LineNumber = LastLineInGroupAlreadyHandled

        ' Nothing is written unless the set reaches past the start line.
        If Lastline > LineNumber Then
            Dim fieldsToCopyAcrossSet As New Dictionary(Of String, Object)
            For Each Fieldri As String In fields.Keys
                If VarColsMinutes(Fieldri).FieldBehavior.Contains("S") Then
                    fieldsToCopyAcrossSet.Add(Fieldri, fields(Fieldri))
                End If
            Next
            If fieldsToCopyAcrossSet.Count > 0 Then
                For t As Integer = LineNumber + 1 To Lastline
                    clUndo.WriteRowInfo(fieldsToCopyAcrossSet, TaskIndex, t, False, False, False, False)
                    HandleCopyAcrossSet = True
                Next
            End If
        End If

    End Function

    ''' <summary>
    ''' Scans sheet rows 2 to LastRow and re-adapts each row whose ReferenceToBase text equals
    ''' ArticleRef, using that row's parent task and line number.
    ''' </summary>
    Private Sub AdaptHostingRows(ByVal ArticleRef As String)
        Dim t As Integer
        For t = 2 To LastRow
            If wsheet.Cells.Item(t, ColReferenceToBase).Text = ArticleRef Then
                Dim HostingTaskIndex As String = GetParentTaskId(t)
                Dim LinenumberOfHosting As Integer = GetLineNr(t)
                AdaptChangedRow(HostingTaskIndex, LinenumberOfHosting, t, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Holds the base rows on the current recursion path of the overload below.
    ''' </summary>
    Private bq As List(Of Integer)
    ''' <summary>
    ''' Re-adapts the rows that host the article at RowInBase, then follows the linked base row from
    ''' GetStatusOfSet recursively. Sheet unprotect and protect happen only at the outermost level.
    ''' </summary>
    Private Sub AdaptHostingRows(ByVal taskindex As String, ByVal RowInBase As Integer, ByVal level As Integer)
        ' The path list is reset only by the top-level call.
        If level = 1 Then bq = New List(Of Integer)
        ' A row already on the path stops the recursion, which breaks link cycles such as A→B→A.
        If Not bq.Contains(RowInBase) Then
            bq.Add(RowInBase)
            ' A base row of 100000 is skipped entirely.
            If Not RowInBase = 100000 Then
                Dim ArticleRef As String = estimate.GetArticleName(taskindex, RowInBase)
                Dim LinkedBaseRow As Integer, Qty As Double, ExcludedQty As Double
                If level = 1 Then Me.frmEstimate.UnprotectBOQ()
                If ArticleRef <> "" Then AdaptHostingRows(ArticleRef)
                estimate.GetStatusOfSet(taskindex, RowInBase, LinkedBaseRow, Qty, ExcludedQty, -1)
                If LinkedBaseRow > 0 Then AdaptHostingRows(taskindex, LinkedBaseRow, level + 1)
                ' The row is removed after its branch finishes, so only its ancestors block a
                ' revisit; a different branch may visit it again.
                bq.Remove(RowInBase)
                If level = 1 Then Me.frmEstimate.ProtectBOQ()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits the message on CR and trims LF and spaces from each part. For each part containing a
    ''' known prefix, it shows a warning with the text after the prefix; the prefix is expected at
    ''' the start of the trimmed line.
    ''' </summary>
    Friend Sub ShowMissedMessage(ByVal message As String)
        Dim OccurenceSplitters() = message.Split(Chr(13))
        Dim msgText As String = ""
        ' Example: "Missed currencies: X" CR LF "Missed material kinds: Y" produces two separate
        ' warning boxes.
        For t As Integer = 0 To UBound(OccurenceSplitters)
            OccurenceSplitters(t) = OccurenceSplitters(t).Trim(Chr(10))
            OccurenceSplitters(t) = OccurenceSplitters(t).Trim()
            If OccurenceSplitters(t).Contains("Missed currencies: ") Then
                msgText = OccurenceSplitters(t).Substring("Missed currencies: ".Length)
                msgText = String.Format(My.Resources.Resources.API_CurrenciesMissing, vbCrLf & msgText & vbCrLf)
                MsgBox(msgText, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            End If
            If OccurenceSplitters(t).Contains("Missed workforce kinds: ") Then
                msgText = OccurenceSplitters(t).Substring("Missed workforce kinds: ".Length)
                msgText = String.Format(My.Resources.Resources.API_WorkforceKindsMissing, vbCrLf & msgText & vbCrLf)
                MsgBox(msgText, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            End If
            If OccurenceSplitters(t).Contains("Missed material kinds: ") Then
                msgText = OccurenceSplitters(t).Substring("Missed material kinds: ".Length)
                msgText = String.Format(My.Resources.Resources.API_MaterialKindsMissing, vbCrLf & msgText & vbCrLf)
                MsgBox(msgText, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the selection with SpreadsheetGear's copy command. For one cell that shows "x" in a
    ''' format-6 column, or one cell in TaskInGantt, it also adds the row's stored Gantt image or
    ''' blob to the clipboard under a custom format. Errors are passed to MyError.
    ''' </summary>
    Friend Sub CopyCell()
        Try

            Dim variablename As String
            Dim VarDefiner As QDAPI.ColumnDefiner

            If Not IsNothing(wbView.RangeSelection) Then
                ' A "," or ";" in the address means several areas; more than one column is also
                ' refused, while several rows in one column are allowed.
                If wbView.RangeSelection.Address.Contains(",") OrElse wbView.RangeSelection.Address.Contains(";") OrElse wbView.RangeSelection.ColumnCount > 1 Then
                    MsgBox(My.Resources.Resources.CannotCopyNonJuxtaosedCells, MsgBoxStyle.OkOnly + vbExclamation)
                    Exit Sub
                End If
            End If

            Clipboard.Clear()

            Dim com As New SpreadsheetGear.Commands.CommandRange.Copy(wbView.RangeSelection)
            wbView.ActiveCommandManager.Execute(com)

            ' Custom data is added only for a single cell; a single-column, multi-row copy keeps
            ' only the ordinary copy.
            If wbView.RangeSelection.CellCount = 1 Then
                variablename = VarInfoOnPosition(wbView.RangeSelection.Column).ColumnID
                VarDefiner = VarColsMinutes.Item(variablename)


                If (VarDefiner.FieldFormat = 6 And wbView.ActiveCell.Text = "x") Or VarDefiner.ColumnId = "TaskInGantt" Then
                    Dim dataObject As DataObject = New DataObject
                    Dim dataObjectWvtie As DataObject = CType(Clipboard.GetDataObject, DataObject)

                    ' Copying every existing format keeps the ordinary paste data next to the
                    ' custom entry.
                    For Each Format As String In dataObjectWvtie.GetFormats()
                        dataObject.SetData(Format, dataObjectWvtie.GetData(Format))
                    Next Format
                    If VarDefiner.ColumnId = "TaskInGantt" Then

                        Dim fixedGanttImage As QDAPI.GanttImage = estimate.GetRowInfoGantt(GetParentTaskId(wbView.ActiveCell.Row), GetLineNr(wbView.ActiveCell.Row))
                        Dim FixedGanttItmeState As New clClipBoardGanttImage(fixedGanttImage)
                        Dim cbFormatGanttImage As DataFormats.Format = DataFormats.GetFormat("GanttImage")
                        dataObject.SetData(cbFormatGanttImage.Name, FixedGanttItmeState)

                    Else
                        Dim RowTypeTmp As QDAPI.Common.RowType
                        Dim FixedDataState As Byte() = estimate.GetRowInfoBlob(GetRowID(wbView.ActiveCell.Row), VarDefiner.ColumnId, RowTypeTmp)

                        Dim FileName As String = ""

                        ' Embedded Word and Excel columns and image columns get fixed file names.
                        ' Office document and PDF columns read the name from the zipped bytes, and
                        ' any other column gets an empty name.
                        Select Case variablename
                            Case "EmbeddedWord"
                                FileName = "a.docx"
                            Case "EmbeddedExcel"
                                FileName = "a.xlsint"
                            Case Else
                                Select Case VarDefiner.UseWhat
                                    Case QDAPI.UseWhatEnum.OfficeDocument, QDAPI.UseWhatEnum.PdfFile
                                        FileName = estimate.MyAPI.GetFileNameFromZippedByteArray(FixedDataState)
                                    Case QDAPI.UseWhatEnum.Image
                                        FileName = "a.docx"
                                End Select
                        End Select

                        Dim cbblob As New clClipBoardArray(FixedDataState, FileName)
                        Dim cbFormatGanttImage As DataFormats.Format = DataFormats.GetFormat("BlobWithFileName")
                        dataObject.SetData(cbFormatGanttImage.Name, cbblob)


                    End If
                    ' Replaces the clipboard content with the combined data object.
                    Clipboard.SetDataObject(dataObject)


                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
End Class
End Namespace
