Imports System.Data
Imports System.Data.SQLite
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "Values of fields across rows of the minutes"

        ''' <summary>A column of Minutes or of a table of a set named by a caller, or "" when it is none of them.</summary>
        Private Function JoinedColumnOrEmpty(name As String, setTable As String) As String
            If String.IsNullOrEmpty(name) Then Return ""
            For Each column In TableColumnTypes("Minutes").Keys
                If String.Equals(column, name, StringComparison.OrdinalIgnoreCase) Then Return "m." & column
            Next
            For Each column In TableColumnTypes(setTable).Keys
                If String.Equals(column, name, StringComparison.OrdinalIgnoreCase) Then Return "d." & column
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Applies a negotiation to the materials of a set: the rows whose field ByColumnID has the
        ''' value ColumnIDValue get the coefficient Negotiation.
        ''' </summary>
        Public Sub AdaptNegotiation(SetOfField As String, ByColumnID As String, ColumnIDValue As String, Negotiation As Double)
            AdaptSetCoefficient("DataMinutesMT", "CoefficientMT", SetOfField, ByColumnID, ColumnIDValue, Negotiation)
        End Sub

        ''' <summary>Applies an efficiency to the workforces of a set: the rows whose field ByColumnID has the value ColumnIDValue get the coefficient Efficiency.</summary>
        Public Sub AdaptEfficiency(SetOfField As String, ByColumnID As String, ColumnIDValue As String, Efficiency As Double)
            AdaptSetCoefficient("DataMinutesWF", "CoefficientWF", SetOfField, ByColumnID, ColumnIDValue, Efficiency)
        End Sub

        Private Sub AdaptSetCoefficient(table As String, coefficient As String, setOfFields As String, byColumn As String, value As String, factor As Double)
            Dim column = JoinedColumnOrEmpty(byColumn, table)
            If column = "" Then Return
            Dim rows As String = "SELECT d.RowID FROM Minutes m INNER JOIN " & table & " d ON m.RowID = d.IDInMinutes WHERE m.ProgressStatementItBelongs = @Version AND d.SetOfFields = @Set AND " & column & " = @Value"
            ExecSql("UPDATE Minutes SET DataIsWrong = 1, SellingDataIsWrong = 1 WHERE RowID IN (SELECT d.IDInMinutes FROM " & table & " d WHERE d.RowID IN (" & rows & "))",
                    P("@Version", ProgressStatement), P("@Set", setOfFields), P("@Value", value))
            ExecSql("UPDATE " & table & " SET " & coefficient & " = @Factor WHERE RowID IN (" & rows & ")",
                    P("@Factor", factor), P("@Version", ProgressStatement), P("@Set", setOfFields), P("@Value", value))
            SetMightNeedRecalc()
            mustrecord = True
        End Sub

        ''' <summary>Adds to the values of a row the fields computed from them (the names of its kinds).</summary>
        Public Sub AdaptVirtualFields(Row As Dictionary(Of String, Object))
            If Row Is Nothing Then Return
            For Each key In Row.Keys.ToList()
                Dim value = Row(key)
                If value Is Nothing Then Continue For
                If key.EndsWith("_MaterialKindID", StringComparison.OrdinalIgnoreCase) Then
                    Dim setOfFields = key.Substring(0, key.Length - "_MaterialKindID".Length)
                    Dim name = CStr(If(Scalar("SELECT FullNameMT FROM Material WHERE SetOfFields = @Set AND MaterialKindID = @Kind", P("@Set", setOfFields), P("@Kind", CStr(value))), ""))
                    Row(setOfFields & "_FullNameMT") = name
                    Row(setOfFields & "_KindAndNameMT") = KindName("KindAndName", CStr(value), name)
                    Row(setOfFields & "_NameAndKindMT") = KindName("NameAndKind", CStr(value), name)
                ElseIf key.EndsWith("_TimeKindID", StringComparison.OrdinalIgnoreCase) Then
                    Dim setOfFields = key.Substring(0, key.Length - "_TimeKindID".Length)
                    Dim name = CStr(If(Scalar("SELECT FullNameWF FROM Workforce WHERE SetOfFields = @Set AND TimeKindID = @Kind", P("@Set", setOfFields), P("@Kind", CStr(value))), ""))
                    Row(setOfFields & "_FullNameWF") = name
                    Row(setOfFields & "_KindAndNameWF") = KindName("KindAndName", CStr(value), name)
                    Row(setOfFields & "_NameAndKindWF") = KindName("NameAndKind", CStr(value), name)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Turns values as the windows show them back into stored values (a search, a default value):
        ''' a virtual column of a kind (its full name, "kind - name", "name - kind" or "name [kind]")
        ''' becomes the kind column of its set, holding the kind; a list whose entries show "key
        ''' text" (ListBox 3) or "text [key]" (ListBox 4 and 5) keeps its key. With SetOfFields only
        ''' the fields of that set are turned ("" = every field).
        ''' </summary>
        Public Sub AdaptVirtualFields(Row As Dictionary(Of String, Object), SetOfFields As String)
            If Row Is Nothing Then Return
            Dim definitions = LoadMinuteFieldDefinitions()
            For Each key In Row.Keys.ToList()
                Dim definition As DataRow = Nothing
                If Not definitions.TryGetValue(key, definition) Then Continue For
                Dim setOfFieldsOfKey As String = CStr(definition("SetOfFields"))
                If Not String.IsNullOrEmpty(SetOfFields) AndAlso Not setOfFieldsOfKey.Equals(SetOfFields, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim text As String = If(Row(key) Is Nothing, "", Convert.ToString(Row(key)))
                Dim hard As String = CStr(definition("HardColumnName"))
                Dim kindColumn As String = ""
                Dim kindsTable As String = ""
                Select Case hard.ToUpperInvariant()
                    Case "KINDANDNAMEMT", "NAMEANDKINDMT", "FULLNAMEMT"
                        kindColumn = "MaterialKindID"
                        kindsTable = "Material"
                    Case "KINDANDNAMEWF", "NAMEANDKINDWF", "FULLNAMEWF"
                        kindColumn = "TimeKindID"
                        kindsTable = "Workforce"
                End Select
                If kindColumn <> "" Then
                    Dim kind As String = KindOfShownText(hard, text)
                    If hard.StartsWith("FullName", StringComparison.OrdinalIgnoreCase) AndAlso text <> "" AndAlso text.IndexOf("["c) < 0 Then
                        Dim found = Scalar("SELECT " & kindColumn & " FROM " & kindsTable & " WHERE SetOfFields = @Set AND " & If(kindsTable = "Material", "FullNameMT", "FullNameWF") & " = @Name",
                                           P("@Set", setOfFieldsOfKey), P("@Name", text))
                        kind = If(found Is Nothing, text, CStr(found))
                    End If
                    Row.Remove(key)
                    Row(If(setOfFieldsOfKey = "", kindColumn, setOfFieldsOfKey & "_" & kindColumn)) = kind
                    Continue For
                End If
                Select Case CInt(definition("ListBox"))
                    Case 3
                        Dim space As Integer = text.IndexOf(" "c)
                        If space > 0 Then Row(key) = text.Substring(0, space)
                    Case 4, 5
                        Dim first As Integer = text.IndexOf("["c) + 1
                        Dim last As Integer = text.IndexOf("]"c)
                        If first > 0 AndAlso last > first Then Row(key) = text.Substring(first, last - first)
                End Select
            Next
        End Sub

        ''' <summary>The kind in a text shown by a virtual column of a kind.</summary>
        Private Shared Function KindOfShownText(hardColumnName As String, text As String) As String
            If text = "" Then Return ""
            Dim first As Integer = text.IndexOf("["c) + 1
            Dim last As Integer = text.IndexOf("]"c)
            If first > 0 AndAlso last > first Then Return text.Substring(first, last - first)
            Dim separator As Integer
            If hardColumnName.StartsWith("KindAndName", StringComparison.OrdinalIgnoreCase) Then
                separator = text.IndexOf(" - ", StringComparison.Ordinal)
                If separator > 0 Then Return text.Substring(0, separator)
                Dim space As Integer = text.IndexOf(" "c)
                Return If(space > 0, text.Substring(0, space), text)
            End If
            If hardColumnName.StartsWith("NameAndKind", StringComparison.OrdinalIgnoreCase) Then
                separator = text.LastIndexOf(" - ", StringComparison.Ordinal)
                If separator >= 0 Then Return text.Substring(separator + 3)
            End If
            Return text
        End Function

        ''' <summary>
        ''' The values of an article about to be written: the fields it leaves empty take the default
        ''' value of their field (with KeepEmpty they stay empty).
        ''' </summary>
        Public Sub ReplaceFields(Fields As Dictionary(Of String, Object), Optional KeepEmpty As Boolean = False)
            If Fields Is Nothing OrElse KeepEmpty Then Return
            Dim definitions = LoadMinuteFieldDefinitions()
            For Each key In Fields.Keys.ToList()
                If Fields(key) IsNot Nothing Then Continue For
                Dim definition As DataRow = Nothing
                If Not definitions.TryGetValue(key, definition) Then Continue For
                Dim place = ResolveMinuteField(key, definitions)
                If place IsNot Nothing AndAlso place.IsText Then
                    Dim text As String = CStr(definition("DefaultValueTextField"))
                    If text <> "" Then Fields(key) = text
                ElseIf CDbl(definition("DefaultValueNumericField")) <> 0 Then
                    Fields(key) = CDbl(definition("DefaultValueNumericField"))
                End If
            Next
        End Sub

        ''' <summary>The fields whose value is the same on every row of the same article (the identifiers of the definitions).</summary>
        Private Function UniqueFieldIDs() As List(Of String)
            Return LoadMinuteFieldDefinitions().Where(Function(kvp) CInt(kvp.Value("IsIdentifier")) <> 0).Select(Function(kvp) kvp.Key).ToList()
        End Function

        ''' <summary>
        ''' Makes the unique fields (the identifiers) of the rows of the same article (same reference
        ''' and database) equal. The rows given win, except in the modes Insert and SynchroAfterDelete,
        ''' where they take the values the other rows have.
        ''' </summary>
        Private Sub SynchronizeUniqueFieldsOf(rows As List(Of MinuteRowImage), mode As ESynchroMode)
            Dim fields = UniqueFieldIDs()
            If fields.Count = 0 OrElse rows.Count = 0 Then Return
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim places As New Dictionary(Of String, MinuteFieldPlace)(StringComparer.OrdinalIgnoreCase)
            If mode = ESynchroMode.NoSynchro Then Return
            ' A new row (or a merge where the parent wins) takes the values of the other rows; otherwise the row gives its values to them.
            Dim takeFromOthers As Boolean = mode = ESynchroMode.Insert OrElse mode = ESynchroMode.SynchroAfterDelete OrElse
                                            mode = ESynchroMode.enumSCHM_ParentOnly OrElse mode = ESynchroMode.enumSCHM_ParentThenChild
            For Each image In rows
                Dim reference As String = CStr(image.Row("Reference"))
                If reference = "" Then Continue For
                Dim others = LoadMinuteRowsWhere("ProgressStatementItBelongs = @Version AND Reference = @Reference AND DatabaseSource = @Source AND RowID <> @ID",
                                                 P("@Version", ProgressStatement), P("@Reference", reference), P("@Source", image.Row("DatabaseSource")), P("@ID", image.RowID))
                If others.Count = 0 Then Continue For
                For Each field In fields
                    If Not places.ContainsKey(field) Then places(field) = ResolveMinuteField(field, definitions)
                    If takeFromOthers Then
                        WriteMinuteField(image.RowID, places(field), MinuteFieldValue(others(0), places(field)))
                    Else
                        Dim value = MinuteFieldValue(image, places(field))
                        For Each other In others
                            WriteMinuteField(other.RowID, places(field), value)
                            FlagMinuteRows("RowID = @ID", P("@ID", other.RowID))
                        Next
                    End If
                Next
            Next
        End Sub

        ''' <summary>Synchronises the unique fields of the rows meeting a condition on the table Minutes (every row when it is Nothing or "").</summary>
        Public Sub SynchronizeUniqueFields(Condition As String, Optional ColumnID As String = "", Optional Mode As ESynchroMode = ESynchroMode.Normal, Optional Prompt As Object = Nothing)
            Dim where As String = "ProgressStatementItBelongs = @Version AND LineNumber > 0" & If(String.IsNullOrEmpty(Condition), "", " AND (" & Condition & ")")
            SynchronizeUniqueFieldsOf(LoadMinuteRowsWhere(where, P("@Version", ProgressStatement)), Mode)
        End Sub

        ''' <summary>Synchronises the unique fields of the rows FirstLine to LastLine of a task.</summary>
        Public Sub SynchronizeUniqueFields(TaskIndex As String, FirstLine As Integer, LastLine As Integer, Optional Mode As ESynchroMode = ESynchroMode.Normal)
            SynchronizeUniqueFieldsOf(LoadMinuteRows(TaskIndex, FirstLine, LastLine), Mode)
        End Sub

        ''' <summary>Empties the fields of the header rows (line 0) that only rows hold (their user fields); the tasks are calculated again.</summary>
        Public Sub CleanUpRow0()
            ExecSql("DELETE FROM DataMinutesExtended WHERE IDInMinutes IN (SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0)", P("@Version", ProgressStatement))
            ExecSql("UPDATE Minutes SET DataIsWrong = 1, SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0", P("@Version", ProgressStatement))
        End Sub

        ''' <summary>
        ''' Writes the fields chosen of the estimate into an article database (its field definitions
        ''' follow those of the estimate).
        ''' </summary>
        Public Sub ImposeEstimateSchemeToArticles(PathNumber As Integer, FileName As String, ColumnDefinitions As IEnumerable(Of ColumnDefiner))
            Dim fullName = DatabaseFullName(PathNumber, FileName)
            If fullName = "" OrElse Not IO.File.Exists(fullName) OrElse ColumnDefinitions Is Nothing Then Return
            Dim database = MyAPI.OpenArticleDatabase(fullName, False, False)
            Try
                Dim existing = database.GetColumnDefinitionMap()
                For Each definition In ColumnDefinitions
                    database.SetColumnDefinition(definition, Not existing.ContainsKey(definition.ColumnId))
                Next
            Finally
                database.Close()
            End Try
        End Sub

#End Region

#Region "The bottom pane of the minutes"

        ' Under the minutes, a workbook of the user may show values of the current row; its names
        ' are the fields of the row and the global variables.

        ''' <summary>Set when the names given to the bottom pane of the minutes may be out of date.</summary>
        Public Property namesInBottomViewOfMinutesMightBeWrong As Boolean = True

        Friend Const MinutesBottomBlobID As String = "#MinutesBottom#"

        ''' <summary>Keeps the workbook of the bottom pane of the minutes in the estimate (per profile).</summary>
        Public Sub saveBottomOfMinutesBlob(Workbook As IWorkbook)
            If Workbook Is Nothing Then Return
            SaveBlobToEnviron(MinutesBottomBlobID, Workbook.SaveToMemory(FileFormat.OpenXMLWorkbook), -1, True)
        End Sub

        ''' <summary>Gives the workbook of the bottom pane only the global variables its formulas use (as names).</summary>
        Public Sub OptimizeBottomPaneOfMinutesByFeedingOnlyUsedNames(Workbook As IWorkbook)
            If Workbook Is Nothing Then Return
            Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each sheet As IWorksheet In Workbook.Worksheets
                Dim range = sheet.UsedRange
                For r As Integer = range.Row To range.Row + range.RowCount - 1
                    For c As Integer = range.Column To range.Column + range.ColumnCount - 1
                        If Not sheet.Cells(r, c).HasFormula Then Continue For
                        For Each token In Text.RegularExpressions.Regex.Matches(sheet.Cells(r, c).Formula, "[A-Za-z_][A-Za-z0-9_\.]*")
                            used.Add(token.ToString())
                        Next
                    Next
                Next
            Next
            For Each kvp In GetGlobalVariables(-1)
                If Not used.Contains(kvp.Key) Then Continue For
                Dim value = kvp.Value.Value
                Dim refersTo As String
                If TypeOf value Is Double OrElse TypeOf value Is Integer OrElse TypeOf value Is Long Then
                    refersTo = "=" & Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
                Else
                    refersTo = "=""" & CStr(If(value, "")).Replace("""", """""") & """"
                End If
                Dim existing = Workbook.Names(kvp.Key)
                If existing IsNot Nothing Then existing.Delete()
                Workbook.Names.Add(kvp.Key, refersTo)
            Next
            namesInBottomViewOfMinutesMightBeWrong = False
        End Sub

        ''' <summary>The names a view offers to paste into a formula: the global variables given (or all) with their values, and the fields of the minutes.</summary>
        Public Function GetValuesForPasteName(ViewKind As View, Optional GlobalVars As Dictionary(Of String, GlobalVarInfo) = Nothing) As Dictionary(Of String, Object)
            Dim result As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each kvp In If(GlobalVars, GetGlobalVariables(-1))
                result(kvp.Key) = kvp.Value.Value
            Next
            For Each kvp In LoadMinuteFieldDefinitions()
                If Not result.ContainsKey(kvp.Key) Then result(kvp.Key) = ShownNameOf(kvp.Value)
            Next
            Return result
        End Function

#End Region

    End Class

End Namespace
