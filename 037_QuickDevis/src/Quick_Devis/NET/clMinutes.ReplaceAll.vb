' Applies a stored Find result across the estimate's minutes. ReplaceAll rewrites one column for
' every row listed in the MinutesSearch table, then flags those rows, resynchronises unique
' fields, empties MinutesSearch and asks for a repaint. StoredSearchData and StoredSearchColumn
' are shared with the search code: a StoredSearchColumn of 0 means the search table must be
' rebuilt before replacing, and ReplaceAll sets it back to 0 when it finishes. SearchNext repeats
' the stored search, and RangeSelectionChanged uses the class State so that selection handling
' runs only while idle. All database work goes through one SQLiteCommand on the estimate
' connection.
Imports LorsaTroMultiLanguageTools
Imports MelneRia

Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Windows.Forms
Imports SyveVik
Imports LorsaTro.Common

Imports Ixdaza.CommonApi
Imports QDAPI

Imports LorsaTro.WorkbookView


Imports LorsaTro.Data.RowIDs
Imports System.Data.SQLite
Imports Application = System.Windows.Forms.Application
Imports Ixdaza.EditorConnector
Imports CS_Add_On.Query

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns

    ''' <summary>
    ''' Replaces oldtext with newtext in the stored search column for every row in MinutesSearch.
    ''' Boolean-format columns get newtext written outright. Text columns use one SQL Replace per
    ''' table when OptionMatch is set and oldtext is non-empty; otherwise they use a row-by-row
    ''' MyReplace inside a transaction. Other field formats write nothing but still run the final
    ''' cleanup.
    ''' </summary>
    Public Sub ReplaceAll(ByVal oldtext As Object, ByVal newtext As Object)
        ' A zero StoredSearchColumn means there is no current search table, so SearchInit is run
        ' with the stored criteria before matches are counted.
        If StoredSearchColumn = 0 Then
            SearchInit(StoredSearchData)
        End If
        ' A column not defined for minutes ends the call with nothing changed.
        If VarColsMinutes.ContainsKey(StoredSearchData.ColumnID) = False Then Exit Sub

        Dim CD As ColumnDefiner = VarColsMinutes.Item(StoredSearchData.ColumnID)
        Dim cmd As New SQLiteCommand("", estimate.EstimateConnection)
        Dim Text As String
        cmd.CommandText = "Select Count(*) from MinutesSearch"
        Dim cnt As Object = cmd.ExecuteScalar
        ' Nothing, DBNull or zero matches ends the call before the confirmation prompt and before
        ' any write.
        If cnt Is Nothing OrElse IsDBNull(cnt) OrElse cnt = 0 Then Exit Sub
        Dim Number As Integer = CInt(cnt)

        Dim ConficsDialogText As String = My.Resources.Resources.ReplacementsForXFieldsNoUndo
        ' The count fills the first placeholder of the resource text and vbCrLf fills the second.
        ' Answering No leaves the data and MinutesSearch untouched.
        If MdlCommonQDV.MsgBox(String.Format(ConficsDialogText, Number.ToString, vbCrLf), vbQuestion + vbYesNo, My.Resources.Resources.General_Confirmation, vbYes) = vbNo _
            Then Exit Sub
        clUndo.InitUndoStack()
        ' Text keeps the hard column name of the searched column, and it stays the SQL column name
        ' even when CD is swapped below.
        Text = CD.HardColumnName
        ' Only newtext is adapted with the column name passed; oldtext is adapted without it. Both
        ' results become the values compared and written below.
        newtext = AdaptVirtualFields(CD, CStr(newtext), Text)
        oldtext = AdaptVirtualFields(CD, CStr(oldtext))
        Dim j As Integer
        Dim TestObj As Object
        Select Case CD.HardColumnName
            ' For the combined kind/name columns, the definer is replaced by the SetOfFields
            ' "_KindID" column. Format, table, SetOfFields and ColumnId then come from that
            ' definer while the SQL still targets Text. Example: SetOfFields "X" looks up
            ' "X_KindID".
            Case "KindAndNameMT", "NameAndKindMT", "FullNameMT", "KindAndNameWF", "NameAndKindWF", "FullNameWF"
                TestObj = CD.SetOfFields & "_KindID"
                CD = CType(VarColsMinutes.Item(TestObj), ColumnDefiner)
        End Select
        'Boolean FieldFormatEnum
        Select Case CD.FieldFormat
            Case FieldFormat.formatBoolCheckBox, FieldFormat.formatBoolBullet
                ' A non-numeric value exits here, after the undo stack has been reset but before
                ' the cleanup at the end, so MinutesSearch and StoredSearchColumn keep their
                ' state.
                If IsNumeric(newtext) = False Then Exit Sub
                ' The number is turned into SQL text and concatenated into the statements. Both
                ' @SetOfFields and @ColumnID are bound, though each statement uses only the one it
                ' needs.
                newtext = QDAPI.Common.Float2SQLString(CType(newtext, Double))
                cmd.Parameters.AddWithValue("@SetOfFields", CD.SetOfFields)
                cmd.Parameters.AddWithValue("@ColumnID", CD.ColumnId)
                Select Case CD.FromWhichTable
                    Case FromWhichTableEnum.FromMinutes
                        cmd.CommandText = "Update Minutes Set " & Text & " = " & CStr(newtext) & " Where RowID IN (Select IDInMinutes From MinutesSearch)"
                        cmd.ExecuteNonQuery()
                    Case FromWhichTableEnum.FromDataMinutesMT
                        cmd.CommandText = "Update DataMinutesMT Set " & Text & " = " & CStr(newtext) & " Where IDInMinutes IN (Select IDInMinutes From MinutesSearch) AND SetOfFields = @SetOfFields"
                        cmd.ExecuteNonQuery()
                    Case FromWhichTableEnum.FromDataMinutesWF
                        cmd.CommandText = "Update DataMinutesWF Set " & Text & " = " & CStr(newtext) & " Where IDInMinutes IN (Select IDInMinutes From MinutesSearch) AND SetOfFields = @SetOfFields"
                        cmd.ExecuteNonQuery()
                    Case FromWhichTableEnum.FromDataMinutesPL
                        cmd.CommandText = "Update DataMinutesPL Set " & Text & " = " & CStr(newtext) & " Where IDInMinutes IN (Select IDInMinutes From MinutesSearch) AND SetOfFields = @SetOfFields"
                        cmd.ExecuteNonQuery()
                    Case FromWhichTableEnum.FromDataMinutesExtended
                        ' Extended rows keep the value in NumericValues and are matched by
                        ' ColumnID rather than SetOfFields.
                        cmd.CommandText = "Update DataMinutesExtended Set NumericValues = " & CStr(newtext) & " Where IDInMinutes IN (Select IDInMinutes From MinutesSearch) AND ColumnID = @ColumnID"
                        cmd.ExecuteNonQuery()
                End Select
                ' Every matched row is flagged through one RowID filter over MinutesSearch.
                estimate.SetDataIsWrongFlags("RowID IN (Select IDInMinutes From MinutesSearch)", True, 1, True)
            Case FieldFormat.formatText
                ' SQLite replace swaps every occurrence of @OldText inside the cell,
                ' case-sensitively, in one statement per table; for example, "Pump A-A" with A→B
                ' becomes "Pump B-B". An empty oldtext takes the row-by-row path instead.
                If StoredSearchData.OptionMatch And oldtext <> "" Then
                    cmd.Parameters.AddWithValue("@SetOfFields", CD.SetOfFields)
                    cmd.Parameters.AddWithValue("@ColumnID", CD.ColumnId)
                    cmd.Parameters.AddWithValue("@OldText", If(CStr(oldtext), ""))
                    cmd.Parameters.AddWithValue("@NewText", If(CStr(newtext), ""))
                    Select Case CD.FromWhichTable
                        Case FromWhichTableEnum.FromMinutes
                            cmd.CommandText = "Update Minutes Set " & Text & " = Replace(" & Text _
                                & ",@OldText,@NewText) Where RowID IN (Select IDInMinutes From MinutesSearch)"
                            cmd.ExecuteNonQuery()
                        Case FromWhichTableEnum.FromDataMinutesMT
                            cmd.CommandText = "Update DataMinutesMT Set " & Text & " = Replace(" & Text _
                                & ",@OldText,@NewText) Where IDInMinutes IN (Select IDInMinutes From MinutesSearch) AND SetOfFields = @SetOfFields"
                            cmd.ExecuteNonQuery()
                        Case FromWhichTableEnum.FromDataMinutesWF
                            cmd.CommandText = "Update DataMinutesWF Set " & Text & " = Replace(" & Text _
                                & ",@OldText,@NewText) Where IDInMinutes IN (Select IDInMinutes From MinutesSearch) AND SetOfFields = @SetOfFields"
                            cmd.ExecuteNonQuery()
                        Case FromWhichTableEnum.FromDataMinutesPL
                            cmd.CommandText = "Update DataMinutesPL Set " & Text & " = Replace(" & Text _
                                & ",@OldText,@NewText) Where IDInMinutes IN (Select IDInMinutes From MinutesSearch) AND SetOfFields = @SetOfFields"
                            cmd.ExecuteNonQuery()
                        Case FromWhichTableEnum.FromDataMinutesExtended
                            ' Extended rows hold text in TextValue and are matched by ColumnID.
                            cmd.CommandText = "Update DataMinutesExtended Set TextValue = Replace(TextValue" _
                                & ",@OldText,@NewText) Where IDInMinutes IN (Select IDInMinutes From MinutesSearch) AND ColumnID = @ColumnID"
                            cmd.ExecuteNonQuery()
                    End Select
                    estimate.SetDataIsWrongFlags("RowID IN (Select IDInMinutes From MinutesSearch)", True, 1, True)
                Else  'not an Exact match search
                    ' Reads the stored old text and IDInMinutes of each match so that each row can
                    ' be replaced in .NET and compared before writing.
                    cmd.CommandText = "Select * From MinutesSearch"
                    Dim cmda As New SQLiteDataAdapter(cmd)
                    Dim dt As New DataTable
                    cmda.Fill(dt)
                    ' All row updates run in one transaction. Any exception rolls back every row
                    ' and is swallowed, after which the cleanup below still runs.
                    estimate.BeginTransaction("clMinutes1")
                    Try
                        For j = 0 To dt.Rows.Count - 1
                            Dim TextOut As String
                            Dim TextOldText As String
                            ' The stored old text is adapted the same way as oldtext, then
                            ' MyReplace produces the candidate value. Unchanged rows are skipped
                            ' and get no per-row flag.
                            TextOldText = AdaptVirtualFields(CD, dt.Rows(j).Item("OldText").ToString)
                            TextOut = MyReplace(TextOldText, CStr(oldtext), CStr(newtext))
                            If TextOut <> TextOldText Then
                                ' Parameters are cleared for each row because the insert paths add
                                ' @KindID and @Currency, which would otherwise be added a second
                                ' time on the next row.
                                cmd.Parameters.Clear()
                                cmd.Parameters.AddWithValue("@SetOfFields", CD.SetOfFields)
                                cmd.Parameters.AddWithValue("@ColumnID", CD.ColumnId)
                                cmd.Parameters.AddWithValue("@TextOut", If(TextOut, ""))
                                cmd.Parameters.AddWithValue("@IDInMinutes", dt.Rows(j).Item("IDInMinutes"))
                                Select Case CD.FromWhichTable
                                    Case FromWhichTableEnum.FromMinutes
                                        cmd.CommandText = "Update Minutes Set " & Text & " = @TextOut Where RowID = @IDInMinutes"
                                        cmd.ExecuteNonQuery()
                                    Case FromWhichTableEnum.FromDataMinutesMT
                                        cmd.CommandText = "Update DataMinutesMT Set " & Text & " = @TextOut " _
                                            & "Where IDInMinutes = @IDInMinutes" _
                                            & " AND SetOfFields = @SetOfFields"
                                        ' Zero updated rows with empty old text is treated as no
                                        ' DataMinutesMT row existing yet for this set, so one is
                                        ' inserted. The kind defaults to the column's default text
                                        ' and the currency to the estimate default; when the
                                        ' replaced column is MaterialKindID or CurrencyMT, TextOut
                                        ' is used for that field instead.
                                        If cmd.ExecuteNonQuery = 0 Then
                                            If TextOldText = "" Then
                                                Dim TimeKindID As String = CD.DefaultValueTextField
                                                Dim CurrencyKindID As String = estimate.GetDefaultCurrency
                                                Select Case Text
                                                    Case "MaterialKindID"
                                                        TimeKindID = TextOut
                                                    Case "CurrencyMT"
                                                        CurrencyKindID = TextOut
                                                End Select
                                                cmd.Parameters.AddWithValue("@KindID", If(TimeKindID, ""))
                                                cmd.Parameters.AddWithValue("@Currency", If(CurrencyKindID, ""))
                                                cmd.CommandText = "Insert INTO DataMinutesMT (IDInMinutes,SetOfFields,MaterialKindID,CurrencyMT) Values(@IDInMinutes" _
                                                    & ",@SetOfFields, @KindID, @Currency)"
                                                cmd.ExecuteNonQuery()
                                            End If
                                        End If
                                    Case FromWhichTableEnum.FromDataMinutesWF
                                        cmd.CommandText = "Update DataMinutesWF Set " & Text & " = @TextOut Where IDInMinutes = " _
                                            & "@IDInMinutes" _
                                            & " AND SetOfFields = @SetOfFields"
                                        ' The same rule applies to DataMinutesWF, whose inserted
                                        ' row carries only TimeKindID; TextOut becomes that value
                                        ' when the column is TimeKindID.
                                        If cmd.ExecuteNonQuery = 0 Then
                                            If TextOldText = "" Then
                                                Dim TimeKindID As String = CD.DefaultValueTextField
                                                If Text = "TimeKindID" Then TimeKindID = TextOut
                                                cmd.Parameters.AddWithValue("@KindID", If(TimeKindID, ""))
                                                cmd.CommandText = "Insert INTO DataMinutesWF (IDInMinutes,SetOfFields,TimeKindID) Values(@IDInMinutes" _
                                                    & ",@SetOfFields, @KindID)"
                                                cmd.ExecuteNonQuery()
                                            End If
                                        End If
                                    Case FromWhichTableEnum.FromDataMinutesPL
                                        ' Sets of fields with the Integer data type get a currency
                                        ' when a planner row is inserted; other types insert
                                        ' PlannerKindID only. The update statement is identical in
                                        ' both branches.
                                        If estimate.GetSetOfFieldInfo(CD.SetOfFields).DataType = QDAPI.Common.EDataType.Integer Then
                                            cmd.CommandText = "Update DataMinutesPL Set " & Text & " = @TextOut Where IDInMinutes = " _
                                                & "@IDInMinutes" _
                                                & " AND SetOfFields = @SetOfFields"
                                            If cmd.ExecuteNonQuery = 0 Then
                                                If TextOldText = "" Then
                                                    Dim TimeKindID As String = CD.DefaultValueTextField
                                                    Dim CurrencyKindID As String = estimate.GetDefaultCurrency
                                                    Select Case Text
                                                        Case "PlannerKindID"
                                                            TimeKindID = TextOut
                                                        Case "CurrencyPL"
                                                            CurrencyKindID = TextOut
                                                    End Select
                                                    cmd.Parameters.AddWithValue("@KindID", If(TimeKindID, ""))
                                                    cmd.Parameters.AddWithValue("@Currency", If(CurrencyKindID, ""))
                                                    cmd.CommandText = "Insert INTO DataMinutesPL (IDInMinutes,SetOfFields,PlannerKindID,CurrencyPL) Values(" _
                                                        & "@IDInMinutes" _
                                                        & ",@SetOfFields, @KindID, @Currency)"
                                                    cmd.ExecuteNonQuery()
                                                End If
                                            End If
                                        Else
                                            cmd.CommandText = "Update DataMinutesPL Set " & Text & " = @TextOut " _
                                                & "Where IDInMinutes = @IDInMinutes" _
                                                & " AND SetOfFields = @SetOfFields"
                                            If cmd.ExecuteNonQuery = 0 Then
                                                If TextOldText = "" Then
                                                    Dim TimeKindID As String = CD.DefaultValueTextField
                                                    If Text = "PlannerKindID" Then TimeKindID = TextOut
                                                    cmd.Parameters.AddWithValue("@KindID", If(TimeKindID, ""))
                                                    cmd.CommandText = "Insert INTO DataMinutesPL (IDInMinutes,SetOfFields,PlannerKindID) Values(" _
                                                        & "@IDInMinutes" _
                                                        & ",@SetOfFields, @KindID)"
                                                    cmd.ExecuteNonQuery()
                                                End If
                                            End If
                                        End If
                                    ' Extended rows are only updated; no row is inserted when none
                                    ' matches.
                                    Case FromWhichTableEnum.FromDataMinutesExtended
                                        cmd.CommandText = "Update DataMinutesExtended Set TextValue = @TextOut Where IDInMinutes = " _
                                            & "@IDInMinutes" _
                                            & " AND ColumnID = @ColumnID"
                                        cmd.ExecuteNonQuery()
                                End Select
                                ' Changed rows are flagged one at a time, with the last argument
                                ' False.
                                estimate.SetDataIsWrongFlags("RowID = " & dt.Rows(j).Item("IDInMinutes"), True, 1, False)
                            End If
                            ' The last row is flagged again with True whether or not it changed,
                            ' so the True call happens once per pass. For example, with three rows
                            ' where rows 0 and 2 changed: row 0 gets False, row 2 gets False then
                            ' True, and row 1 gets nothing.
                            If j = dt.Rows.Count - 1 Then estimate.SetDataIsWrongFlags("RowID = " & dt.Rows(j).Item("IDInMinutes"), True, 1, True)
                        Next
                        estimate.CommitTransaction()

                    Catch ex As Exception
                        estimate.RollbackTransaction()
                    End Try
                End If
        End Select

        ' This must run before MinutesSearch is emptied, because the filter selects rows through
        ' it. It uses the searched ColumnID, not the possibly swapped CD.
        estimate.SynchronizeUniqueFields("RowID IN (Select IDInMinutes From MinutesSearch)", StoredSearchData.ColumnID)
        ' Reset so that the next ReplaceAll rebuilds the search table.
        StoredSearchColumn = 0
        ' Drops the leftover parameters before the delete.
        cmd.Parameters.Clear()
        cmd.CommandText = "Delete from MinutesSearch"
        cmd.ExecuteNonQuery()
        ' Overhead costs are always marked for reload, while the Gantt is marked for refresh only
        ' when a Gantt feature is active.
        estimate.MustReloadOverheadCosts = True
        If estimate.GanttFeature <> QDAPI.Estimate.EGantt.GanttNone Then estimate.MustReFreshGantt = True
        RepaintView()
    End Sub

    ''' <summary>
    ''' Repeats the stored search only when its text is non-empty. Errors go to MyError instead of
    ''' reaching the caller.
    ''' </summary>
    Friend Sub SearchNext()
        Try
            If StoredSearchData.text <> "" Then Search(StoredSearchData)
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the result of RangeSelectionChanged1, or "" when the class is not initialized or not
    ''' idle.
    ''' </summary>
    Friend Function RangeSelectionChanged() As String
        If Initialized = False Then Return ""
        Dim Result As String = ""
        ' Switching to Busy keeps selection changes raised during this work from re-entering.
        ' Finally restores Idle even after an error, which is reported through MyError while
        ' Result keeps whatever was set before it.
        If State = ClassState.Idle Then   'Not in Editing mode
            State = ClassState.Busy
            Try
                Result = RangeSelectionChanged1()
                ' When the summary form is open, it is adapted to the new selection after the
                ' range is processed.
                If Me.frmEstimate.frmSum IsNot Nothing Then Me.frmEstimate.frmSum.Adapt(frmSummary.type.Selection)
            Catch ex As Exception
                MyError(ex, True)
            Finally
                State = ClassState.Idle
            End Try
        End If
        Return Result
    End Function
End Class


End Namespace
