Imports System.Data
Imports System.Globalization
Imports System.Reflection

Namespace QDAPI

    Partial Public Class Estimate

        ' The fields (columns) of the estimate: one row per field in MinColsDefinition (what the field
        ' is), and rows in MinColsFormatting for its place and look in each view (ViewedWhere), for
        ' everyone (User = '') or for a profile (User = ProfileID). The members of ColumnDefiner that
        ' have a column of the same name are stored there; the others are kept as "name=value" lines in
        ' the text column Properties (definition) or Formatting (look).

        ''' <summary>The members of a field that belong to its look in a view (kept per view and profile).</summary>
        Private Shared ReadOnly FormattingMembers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "PositionOfField", "AllowEntry", "Allowed", "Width", "Collapsed", "HAlign", "VAlign", "DoNotWordWrap", "BackColor", "ForeColor",
            "FontName", "FontSize", "NumberFormat", "Visible", "IsVisible", "HideInEstimate", "HideInProgress", "ConditionalFormat", "AllowedInBottom"}

        Private Shared ReadOnly NotStoredMembers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"MyAPI", "RowId", "ColumnId"}

        Private Shared Function StoredFields() As FieldInfo()
            Return GetType(ColumnDefiner).GetFields(BindingFlags.Public Or BindingFlags.Instance).Where(Function(f) Not NotStoredMembers.Contains(f.Name)).ToArray()
        End Function

        ''' <summary>A member value as text (invariant culture).</summary>
        Private Shared Function ValueToText(value As Object) As String
            If value Is Nothing Then Return ""
            If TypeOf value Is Drawing.Color Then Return CType(value, Drawing.Color).ToArgb().ToString(CultureInfo.InvariantCulture)
            If TypeOf value Is Boolean Then Return If(CBool(value), "1", "0")
            If value.GetType().IsEnum Then Return Convert.ToInt64(value).ToString(CultureInfo.InvariantCulture)
            If TypeOf value Is Dictionary(Of String, String) Then
                Return String.Join(ChrW(2), CType(value, Dictionary(Of String, String)).Select(Function(kv) kv.Key & ChrW(3) & kv.Value))
            End If
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function TextToValue(text As String, type As Type) As Object
            If type Is GetType(String) Then Return text
            If type Is GetType(Object) Then Return If(text = "", Nothing, text)
            If type Is GetType(Drawing.Color) Then Return If(text = "", Drawing.Color.Empty, Drawing.Color.FromArgb(Integer.Parse(text, CultureInfo.InvariantCulture)))
            If type Is GetType(Boolean) Then Return text = "1" OrElse text.Equals("True", StringComparison.OrdinalIgnoreCase) OrElse text = "-1"
            If type.IsEnum Then Return [Enum].ToObject(type, If(text = "", 0L, Long.Parse(text, CultureInfo.InvariantCulture)))
            If type Is GetType(Dictionary(Of String, String)) Then
                If text = "" Then Return Nothing
                Dim result As New Dictionary(Of String, String)
                For Each pair In text.Split(ChrW(2))
                    Dim parts = pair.Split(ChrW(3))
                    result(parts(0)) = If(parts.Length > 1, parts(1), "")
                Next
                Return result
            End If
            If text = "" Then Return Activator.CreateInstance(type)
            Return Convert.ChangeType(text, type, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function PackLines(values As Dictionary(Of String, String)) As String
            Return String.Join(vbLf, values.Select(Function(kv) kv.Key & "=" & kv.Value.Replace("\", "\\").Replace(vbLf, "\n")))
        End Function

        Private Shared Function UnpackLines(text As String) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If String.IsNullOrEmpty(text) Then Return result
            For Each line In text.Split(ChrW(10))
                Dim i = line.IndexOf("="c)
                If i <= 0 Then Continue For
                result(line.Substring(0, i)) = line.Substring(i + 1).Replace("\n", vbLf).Replace("\\", "\")
            Next
            Return result
        End Function

        ''' <summary>The ViewedWhere code of a view: 0 minutes, 1 nomenclatures, 2 WBS minutes, 3 Gantt planner.</summary>
        Friend Shared Function ViewedWhereOf(view As View) As Integer
            Select Case view
                Case View.Nomenclature, View.ViewNomen, View.Nomen, View.Nomenclatures
                    Return 1
                Case View.WBSminutes, View.WbsMinutesColumnDefinitionView, View.LeftBoQMinutes
                    Return 2
                Case View.Gantt, View.GanttColumnDefinitionView, View.RightPlannerMinutes, View.Gantt_Planning
                    Return 3
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>True for the "every view" code (-1) and the views meaning all columns.</summary>
        Private Shared Function IsAllViews(view As View) As Boolean
            Return CInt(view) < 0 OrElse view = View.All OrElse view = View.AllColumns OrElse view = View.ColumnDefinitionView
        End Function

        ''' <summary>Writes the definitions of fields into an estimate file (a new estimate gets the default fields so).</summary>
        Friend Sub WriteColumnDefinitions(definitions As IEnumerable(Of ColumnDefiner))
            For Each definition In definitions
                WriteDefinitionRow(definition)
                WriteFormattingRow(definition, "", 0)
            Next
        End Sub

        Private Sub WriteDefinitionRow(definition As ColumnDefiner)
            Dim tableColumns = New HashSet(Of String)(GetColumnNames("MinColsDefinition"), StringComparer.OrdinalIgnoreCase)
            Dim names As New List(Of String) From {"ColumnID"}
            Dim params As New List(Of SQLite.SQLiteParameter) From {P("@ColumnID", definition.ColumnId)}
            Dim others As New Dictionary(Of String, String)
            For Each f In StoredFields()
                If FormattingMembers.Contains(f.Name) Then Continue For
                Dim value = f.GetValue(definition)
                If tableColumns.Contains(f.Name) Then
                    names.Add(f.Name)
                    Dim column As Object = value
                    If value Is Nothing Then
                        column = ""
                    ElseIf TypeOf value Is Boolean Then
                        column = If(CBool(value), 1, 0)
                    ElseIf value.GetType().IsEnum Then
                        column = Convert.ToInt64(value)
                    End If
                    params.Add(P("@" & f.Name, column))
                Else
                    others(f.Name) = ValueToText(value)
                End If
            Next
            names.Add("Properties")
            params.Add(P("@Properties", PackLines(others)))
            ExecSql("INSERT OR REPLACE INTO MinColsDefinition (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", names.Select(Function(n) "@" & n)) & ")", params.ToArray())
        End Sub

        Private Sub WriteFormattingRow(definition As ColumnDefiner, user As String, viewedWhere As Integer)
            Dim look As New Dictionary(Of String, String)
            For Each f In StoredFields()
                If FormattingMembers.Contains(f.Name) Then look(f.Name) = ValueToText(f.GetValue(definition))
            Next
            ExecSql("INSERT OR REPLACE INTO MinColsFormatting (ColumnID, User, ViewedWhere, PositionOfField, AllowEntry, Allowed, AllowFormat, Width, Collapsed, HideInView, Formatting) " &
                    "VALUES (@ColumnID, @User, @Viewed, @Position, @AllowEntry, @Allowed, @AllowFormat, @Width, @Collapsed, @Hide, @Formatting)",
                    P("@ColumnID", definition.ColumnId), P("@User", user), P("@Viewed", viewedWhere), P("@Position", definition.PositionOfField),
                    P("@AllowEntry", definition.AllowEntry), P("@Allowed", definition.Allowed), P("@AllowFormat", definition.AllowEntryForEditing),
                    P("@Width", definition.Width), P("@Collapsed", definition.Collapsed), P("@Hide", If(definition.IsVisible, 0, 1)), P("@Formatting", PackLines(look)))
        End Sub

        Private Shared Sub ApplyMembers(definition As ColumnDefiner, values As Dictionary(Of String, String))
            For Each f In StoredFields()
                Dim text As String = Nothing
                If values.TryGetValue(f.Name, text) Then
                    Try
                        f.SetValue(definition, TextToValue(text, f.FieldType))
                    Catch ex As FormatException
                        ' A value of another version of the field: the default stays.
                    End Try
                End If
            Next
        End Sub

        ''' <summary>
        ''' The fields of the estimate as one view shows them, keyed by ColumnID: the definitions, with
        ''' the look of the view for the profile (or for everyone). With OnlyAllowed, only the fields
        ''' allowed in the estimate.
        ''' </summary>
        Public Function GetColumnDefinitionMap(Optional View As View = View.AllColumns, Optional OnlyAllowed As Boolean = False, Optional ProfileID As String = "") As Dictionary(Of String, ColumnDefiner)
            Dim result As New Dictionary(Of String, ColumnDefiner)(StringComparer.OrdinalIgnoreCase)
            Using dt = GetDataTable("SELECT * FROM MinColsDefinition ORDER BY RowID")
                For Each row As DataRow In dt.Rows
                    Dim definition As New ColumnDefiner With {.ColumnId = CStr(row("ColumnID")), .RowId = CInt(row("RowID")), .MyAPI = MyAPI}
                    Dim values = UnpackLines(CStr(row("Properties")))
                    For Each column As DataColumn In dt.Columns
                        If column.ColumnName = "Properties" OrElse column.ColumnName = "RowID" OrElse column.ColumnName = "ColumnID" Then Continue For
                        values(column.ColumnName) = ValueToText(If(row(column) Is DBNull.Value, Nothing, row(column)))
                    Next
                    ApplyMembers(definition, values)
                    result(definition.ColumnId) = definition
                Next
            End Using
            Dim viewedWhere = ViewedWhereOf(View)
            ' The look for everyone, then the one of the profile over it.
            Dim users As New List(Of String) From {""}
            If ProfileID <> "" Then users.Add(ProfileID)
            For Each user In users
                Using dt = GetDataTable("SELECT * FROM MinColsFormatting WHERE User = @User AND ViewedWhere = @Viewed", P("@User", user), P("@Viewed", viewedWhere))
                    For Each row As DataRow In dt.Rows
                        Dim definition As ColumnDefiner = Nothing
                        If Not result.TryGetValue(CStr(row("ColumnID")), definition) Then Continue For
                        ApplyMembers(definition, UnpackLines(CStr(row("Formatting"))))
                        definition.PositionOfField = CInt(row("PositionOfField"))
                        definition.AllowEntry = CInt(row("AllowEntry"))
                        definition.Allowed = CInt(row("Allowed"))
                    Next
                End Using
            Next
            If OnlyAllowed Then
                For Each key In result.Keys.ToList()
                    If result(key).Allowed = 0 Then result.Remove(key)
                Next
            End If
            Return result
        End Function

        ''' <summary>The definition of one field (Nothing when the estimate has no such field).</summary>
        Public Function GetColumnDefinition(ColumnID As String, Optional View As View = View.All, Optional OnlyAllowed As Boolean = False) As ColumnDefiner
            Dim map = GetColumnDefinitionMap(View, OnlyAllowed, "")
            Dim result As ColumnDefiner = Nothing
            map.TryGetValue(ColumnID, result)
            Return result
        End Function

        ''' <summary>Writes a field: its definition, and its look in the view (every view for -1) for the profile or for everyone.</summary>
        Public Sub SetColumnDefinition(View As View, ColumnDefinition As ColumnDefiner, RecreateView As Boolean)
            SetColumnDefinition(View, ColumnDefinition, RecreateView, True, "", True)
        End Sub

        Public Sub SetColumnDefinition(View As View, ColumnDefinition As ColumnDefiner, RecreateView As Boolean, WriteDefinition As Boolean, Optional ProfileID As String = "", Optional ForEveryone As Boolean = True)
            Dim owned = BeginOwnTransaction()
            Try
                If WriteDefinition Then WriteDefinitionRow(ColumnDefinition)
                Dim user = If(ForEveryone OrElse ProfileID = "", "", ProfileID)
                If IsAllViews(View) Then
                    For Each viewed In New Integer() {0, 1, 2, 3}
                        WriteFormattingRow(ColumnDefinition, user, viewed)
                    Next
                Else
                    WriteFormattingRow(ColumnDefinition, user, ViewedWhereOf(View))
                End If
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
        End Sub

        ''' <summary>Writes the positions of the fields in a view (ColumnID -> position; 0 = not shown).</summary>
        Public Sub SetColumnPositions(View As View, ColumnPositions As Dictionary(Of String, Integer))
            Dim viewed = If(IsAllViews(View), New Integer() {0, 1, 2, 3}, New Integer() {ViewedWhereOf(View)})
            Dim map = GetColumnDefinitionMap(View, False, "")
            Dim owned = BeginOwnTransaction()
            Try
                For Each pair In ColumnPositions
                    Dim definition As ColumnDefiner = Nothing
                    If Not map.TryGetValue(pair.Key, definition) Then Continue For
                    definition.PositionOfField = pair.Value
                    For Each v In viewed
                        If CLng(Scalar("SELECT COUNT(*) FROM MinColsFormatting WHERE ColumnID = @ID AND User = '' AND ViewedWhere = @Viewed", P("@ID", pair.Key), P("@Viewed", v))) = 0 Then
                            WriteFormattingRow(definition, "", v)
                        Else
                            ExecSql("UPDATE MinColsFormatting SET PositionOfField = @Position WHERE ColumnID = @ID AND ViewedWhere = @Viewed", P("@Position", pair.Value), P("@ID", pair.Key), P("@Viewed", v))
                        End If
                    Next
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
        End Sub

        ''' <summary>Gives the fields of a view (every view for -1) their default look: the looks written per profile are removed.</summary>
        Public Sub SetColumnDefinitionToDefault(View As View)
            If IsAllViews(View) Then
                ExecSql("DELETE FROM MinColsFormatting WHERE User <> ''")
            Else
                ExecSql("DELETE FROM MinColsFormatting WHERE User <> '' AND ViewedWhere = @Viewed", P("@Viewed", ViewedWhereOf(View)))
            End If
            mustrecord = True
        End Sub

        ''' <summary>Every field of the minutes.</summary>
        Public Function GetAllMinutesFieldsDefinition() As List(Of ColumnDefiner)
            Return GetColumnDefinitionMap(View.AllColumns, False, "").Values.ToList()
        End Function

        ''' <summary>The mnemonics (ColumnIDs) of every field of the minutes.</summary>
        Public Function GetAllMinutesFieldsMnemonics() As List(Of String)
            Return GetColumnDefinitionMap(View.AllColumns, False, "").Keys.ToList()
        End Function

        ''' <summary>A column name of a view may carry an extension after "$" (the progress statement it shows): the mnemonic is the part before.</summary>
        Public Function GetFieldMnemonic(ColumnName As String) As String
            If ColumnName Is Nothing Then Return ""
            Dim i = ColumnName.IndexOf("$"c)
            Return If(i >= 0, ColumnName.Substring(0, i), ColumnName)
        End Function

        ''' <summary>The extension of a column name (from "$" on; "" when none).</summary>
        Public Function GetExtension(ColumnName As String) As String
            If ColumnName Is Nothing Then Return ""
            Dim i = ColumnName.IndexOf("$"c)
            Return If(i >= 0, ColumnName.Substring(i), "")
        End Function

        ''' <summary>The field that holds the quantity of the minutes ("Quantity" unless another field stands for it).</summary>
        Public Function getQuantityRep() As String
            Dim rep = GetInformationText("QuantityRep")
            Return If(rep = "", "Quantity", rep)
        End Function

        Public Function IsQuantityRep(ColumnID As String) As Boolean
            Return String.Equals(ColumnID, getQuantityRep(), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The field the references of the minutes are read from ("" = Reference).</summary>
        Public Property ReferenceField As String
            Get
                Return GetInformationText("ReferenceField")
            End Get
            Set(value As String)
                SetInformation("ReferenceField", 0, If(value = "<CleanUp>", "", value))
            End Set
        End Property

        ''' <summary>True when the field exists in the estimate.</summary>
        Private Function FieldExists(columnID As String) As Boolean
            Return CLng(Scalar("SELECT COUNT(*) FROM MinColsDefinition WHERE UPPER(ColumnID) = UPPER(@ID) OR UPPER(HardColumnName) = UPPER(@ID)", P("@ID", columnID))) > 0
        End Function

        ' What the minutes must handle, by the fields the estimate has (read at Initialize).
        Public Property mustHandleFormulaOnQuantity As Boolean
        Public Property mustHandleEvaluatedQuantity As Boolean
        Public Property mustHandleVariablesForSets As Boolean
        Public Property mustHandleThroughPut As Boolean
        Public Property mustHandleLocalThroughput As Boolean
        Public Property mustHandleQuantityFactor As Boolean
        Public Property mustHandleIsHeaderOfSet As Boolean
        Public Property mustHandleCommentForQuantityFormula As Boolean
        Public Property mustHandleWorkbookWrittingToWBSVariables As Boolean
        Public Property mustAllocateWBSColumnToWBSSellingPrices As Boolean

        ''' <summary>Sets the mustHandle flags from the fields of the estimate.</summary>
        Private Sub LoadFieldFlags()
            mustHandleFormulaOnQuantity = FieldExists("FORMULA_FOR_QUANTITY")
            mustHandleEvaluatedQuantity = FieldExists("EVALUATED_QUANTITY")
            mustHandleVariablesForSets = FieldExists("VARIABLES_FOR_SETS")
            mustHandleThroughPut = FieldExists("THROUGHPUT_PACE")
            mustHandleLocalThroughput = FieldExists("UNITSOFTHROUGHPUT")
            mustHandleQuantityFactor = FieldExists("QuantityPerUnit")
            mustHandleIsHeaderOfSet = FieldExists("IsGroupHeader")
            mustHandleCommentForQuantityFormula = mustHandleFormulaOnQuantity
            CheckmustHandleWorkbookWrittingToWBSVariables()
            mustAllocateWBSColumnToWBSSellingPrices = GetInformationValue("AllocateWBSColumnToWBSSellingPrices") <> 0
        End Sub

        ''' <summary>Sets mustHandleWorkbookWrittingToWBSVariables: True when a WBS variable is written by a workbook.</summary>
        Public Sub CheckmustHandleWorkbookWrittingToWBSVariables()
            mustHandleWorkbookWrittingToWBSVariables = CLng(Scalar("SELECT COUNT(*) FROM LocalVars WHERE WorkbookWrittingIt <> ''")) > 0
        End Sub

        ''' <summary>Sets mustHandleFormulaOnQuantity from the fields given; returns "" (the formula needs no other field).</summary>
        Public Function CheckMustHandleFormulaOnQuantity(Fields As Dictionary(Of String, ColumnDefiner)) As String
            mustHandleFormulaOnQuantity = Fields IsNot Nothing AndAlso Fields.Values.Any(Function(f) String.Equals(f.HardColumnName, "FORMULA_FOR_QUANTITY", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(f.ColumnId, "FORMULA_FOR_QUANTITY", StringComparison.OrdinalIgnoreCase))
            mustHandleCommentForQuantityFormula = mustHandleFormulaOnQuantity
            Return ""
        End Function

        ''' <summary>Sets the throughput flags from the fields given; returns "" or a message telling what is missing.</summary>
        Public Function CheckMustHandleThroughPut(Fields As Dictionary(Of String, ColumnDefiner)) As String
            Dim has = Function(name As String) Fields IsNot Nothing AndAlso Fields.Values.Any(Function(f) String.Equals(f.HardColumnName, name, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(f.ColumnId, name, StringComparison.OrdinalIgnoreCase))
            mustHandleThroughPut = has("THROUGHPUT_PACE")
            mustHandleLocalThroughput = has("UNITSOFTHROUGHPUT")
            If mustHandleThroughPut AndAlso Not mustHandleLocalThroughput Then Return "The field UNITSOFTHROUGHPUT is needed with THROUGHPUT_PACE."
            Return ""
        End Function

        ''' <summary>
        ''' Checks the fields of the minutes that allocate the overhead amount (their formula uses OVH_Overhead); returns ""
        ''' (the rows using OVH_Overhead are computed again when the overheads change: nothing is missing).
        ''' </summary>
        Public Function CheckMustHandleAllocateOverheadAmount(Fields As Dictionary(Of String, ColumnDefiner)) As String
            Return ""
        End Function

    End Class

End Namespace
