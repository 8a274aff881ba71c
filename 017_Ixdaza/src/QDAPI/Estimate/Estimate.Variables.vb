Imports System.Data
Imports System.Data.SQLite
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "Global variables (table GlobalVars)"

        Private _GlobalVars As DataTable

        ''' <summary>The global variables of the current version, keyed by VarName (columns of the table GlobalVars).</summary>
        Public ReadOnly Property GlobalVars As DataTable
            Get
                If _GlobalVars Is Nothing Then LoadGlobalVars()
                Return _GlobalVars
            End Get
        End Property

        ''' <summary>The names of the variables already reported as wrong during a calculation.</summary>
        Public ReadOnly Property GlobalVarsAlreadyReported As New List(Of String)

        ''' <summary>Raised when the global variables were changed.</summary>
        Public Event GlobalVariablesChanged As EventHandler

        Private Sub LoadGlobalVars()
            Dim dt = GetDataTable("SELECT * FROM GlobalVars WHERE ProgressStatementItBelongs = @Version ORDER BY VarName", P("@Version", ProgressStatement))
            dt.PrimaryKey = {dt.Columns("VarName")}
            _GlobalVars = dt
        End Sub

        ''' <summary>Reloads the global variables after the table GlobalVars was changed by SQL.</summary>
        Public Sub GlobalVarsChanged()
            LoadGlobalVars()
            RaiseEvent GlobalVariablesChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Forgets the variables in memory; they are read again when next used.</summary>
        Public Sub InvalidateGlobalVariables()
            _GlobalVars = Nothing
            GlobalVarsAlreadyReported.Clear()
        End Sub

        ''' <summary>The kind a variable type stands for: text, number or date.</summary>
        Friend Shared Function KindOfVarType(varType As EGlobalVarType) As EGlobalVarType
            Select Case varType
                Case EGlobalVarType.String, EGlobalVarType.Double, EGlobalVarType.Date
                    Return varType
            End Select
            Dim name As String = varType.ToString().ToUpperInvariant()
            If name.Contains("DATE") OrElse name.Contains("TIME") OrElse name = "DAT" Then Return EGlobalVarType.Date
            If name.Contains("DOUBLE") OrElse name.Contains("NUM") OrElse name.Contains("INTEGER") OrElse name.Contains("PRIC") Then Return EGlobalVarType.Double
            Return EGlobalVarType.String
        End Function

        ''' <summary>The value of a variable row, as a String, Double or Date.</summary>
        Private Shared Function ValueOfVarRow(row As DataRow, kind As EGlobalVarType) As Object
            Select Case kind
                Case EGlobalVarType.Double
                    Return CDbl(row("DoubleValue"))
                Case EGlobalVarType.Date
                    Return Common.DateTimeFromJulianDay(CDbl(row("DoubleValue")))
                Case Else
                    Return CStr(row("StringValue"))
            End Select
        End Function

        ''' <summary>The global variables of a version (-1 = the current one), keyed by name.</summary>
        Public Function GetGlobalVariables(Optional Version As Integer = -1) As Dictionary(Of String, GlobalVarInfo)
            Dim table As DataTable
            If Version < 0 OrElse Version = ProgressStatement Then
                table = GlobalVars
            Else
                table = GetDataTable("SELECT * FROM GlobalVars WHERE ProgressStatementItBelongs = @Version", P("@Version", Version))
            End If
            Dim result As New Dictionary(Of String, GlobalVarInfo)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In table.Rows
                Dim kind = KindOfVarType(CType(CInt(row("Type")), EGlobalVarType))
                Dim info As New GlobalVarInfo With {.VarName = CStr(row("VarName")), .VarType = kind,
                                                    .Access = CType(CInt(row("Access")), EGlobalVarAccess), .Value = ValueOfVarRow(row, kind)}
                result(info.VarName) = info
            Next
            Return result
        End Function

        ''' <summary>
        ''' Writes a global variable of the current version (created when missing). Returns False when
        ''' the value cannot be converted to the type (HasError is then set).
        ''' </summary>
        Public Function WriteGlobalVariable(VarName As String, VarType As EGlobalVarType, Value As Object, Access As EGlobalVarAccess,
                                            Optional DontRecord As Boolean = False, Optional SettingOfCalculationFlags As Boolean = True,
                                            Optional Silent As Boolean = False, Optional ByRef HasError As Boolean = False) As Boolean
            Return WriteGlobalVariableCore(VarName, KindOfVarType(VarType), Value, Access, DontRecord, HasError)
        End Function

        ''' <summary>As WriteGlobalVariable, but an existing variable keeps its type (the value is converted to it).</summary>
        Public Function WriteGlobalVariableNoTypeChange(VarName As String, VarType As EGlobalVarType, Value As Object, Access As EGlobalVarAccess,
                                                        Optional DontRecord As Boolean = False, Optional SettingOfCalculationFlags As Boolean = True) As Boolean
            Dim kind = KindOfVarType(VarType)
            Dim existing = GlobalVars.Rows.Find(VarName)
            If existing IsNot Nothing Then kind = KindOfVarType(CType(CInt(existing("Type")), EGlobalVarType))
            Return WriteGlobalVariableCore(VarName, kind, Value, Access, DontRecord, False)
        End Function

        Private Function WriteGlobalVariableCore(varName As String, kind As EGlobalVarType, value As Object, access As EGlobalVarAccess, dontRecord As Boolean, ByRef hasError As Boolean) As Boolean
            Dim text As String = ""
            Dim number As Double = 0
            hasError = False
            Try
                Select Case kind
                    Case EGlobalVarType.Double
                        number = If(value Is Nothing OrElse value Is DBNull.Value OrElse CStr(value) = "", 0, CDbl(value))
                    Case EGlobalVarType.Date
                        If TypeOf value Is Date Then
                            number = Common.JulianDayFromDateTime(CDate(value))
                        ElseIf TypeOf value Is Double Then
                            number = CDbl(value)
                        ElseIf value Is Nothing OrElse CStr(value) = "" Then
                            number = 2415020.5
                        Else
                            number = Common.JulianDayFromDateTime(CDate(value))
                        End If
                    Case Else
                        text = If(value Is Nothing OrElse value Is DBNull.Value, "", CStr(value))
                End Select
            Catch ex As InvalidCastException
                hasError = True
                Return False
            End Try
            Dim changed = MustBeSaved
            Dim owned = BeginOwnTransaction()
            Try
                ExecSql("INSERT OR REPLACE INTO GlobalVars (ProgressStatementItBelongs, VarName, Type, Access, StringValue, DoubleValue, Comment) " &
                        "VALUES (@Version, @Name, @Type, @Access, @Text, @Number, COALESCE((SELECT Comment FROM GlobalVars WHERE ProgressStatementItBelongs = @Version AND VarName = @Name), ''))",
                        P("@Version", ProgressStatement), P("@Name", varName), P("@Type", CInt(kind)), P("@Access", CInt(access)), P("@Text", text), P("@Number", number))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            ' The table in memory follows.
            Dim table = GlobalVars
            Dim row = table.Rows.Find(varName)
            If row Is Nothing Then
                row = table.NewRow()
                For Each column As DataColumn In table.Columns
                    If column.DataType Is GetType(String) Then row(column) = "" Else If column.ColumnName <> "RowID" Then row(column) = 0
                Next
                row("VarName") = varName
                row("ProgressStatementItBelongs") = ProgressStatement
                table.Rows.Add(row)
            End If
            row("Type") = CInt(kind)
            row("Access") = CInt(access)
            row("StringValue") = text
            row("DoubleValue") = number
            table.AcceptChanges()
            ' A system variable (SYS_: the program's image of the estimate and its file, written again at each opening, save and
            ' calculation) records no change, nor does a write told not to record.
            mustrecord = If(dontRecord OrElse varName.StartsWith("SYS_", StringComparison.OrdinalIgnoreCase), changed, True)
            Return True
        End Function

        ''' <summary>Removes a global variable of the current version.</summary>
        Public Sub DeleteGlobalVariable(VarName As String)
            ExecSql("DELETE FROM GlobalVars WHERE ProgressStatementItBelongs = @Version AND VarName = @Name", P("@Version", ProgressStatement), P("@Name", VarName))
            Dim row = GlobalVars.Rows.Find(VarName)
            If row IsNot Nothing Then
                GlobalVars.Rows.Remove(row)
                GlobalVars.AcceptChanges()
            End If
            If Not VarName.StartsWith("SYS_", StringComparison.OrdinalIgnoreCase) Then mustrecord = True
        End Sub

        ''' <summary>Writes every global variable of the current version again (after the table in memory was changed).</summary>
        Public Function WriteGlobalVars(Optional ShowMessages As Boolean = True) As Boolean
            For Each row As DataRow In GlobalVars.Rows
                ExecSql("UPDATE GlobalVars SET Type = @Type, Access = @Access, StringValue = @Text, DoubleValue = @Number WHERE ProgressStatementItBelongs = @Version AND VarName = @Name",
                        P("@Type", row("Type")), P("@Access", row("Access")), P("@Text", row("StringValue")), P("@Number", row("DoubleValue")),
                        P("@Version", ProgressStatement), P("@Name", row("VarName")))
            Next
            Return True
        End Function

        ''' <summary>
        ''' Defines every global variable as a name of the workbook (a text as a string constant, a
        ''' number or a date as a number), so that the formulas of the workbook can use them.
        ''' </summary>
        Public Sub FillWorkBookWithGlobalVariables(Workbook As IWorkbook)
            If Workbook Is Nothing Then Return
            For Each info In GetGlobalVariables(-1).Values
                Dim name As IName = Workbook.Names(info.VarName)
                If name Is Nothing Then
                    Try
                        name = Workbook.Names.Add(info.VarName, "=0")
                    Catch ex As Exception
                        Continue For
                    End Try
                End If
                Select Case info.VarType
                    Case EGlobalVarType.Double
                        Common.WriteNameWithValue(name, CDbl(info.Value), False)
                    Case EGlobalVarType.Date
                        Common.WriteNameWithValue(name, CDate(info.Value).ToOADate(), False)
                    Case Else
                        Common.WriteNameWithString(name, CStr(info.Value))
                End Select
            Next
        End Sub

        ''' <summary>The global variables as a context for the formulas of the article databases (name -> value).</summary>
        Public Function GetGLVContext() As Dictionary(Of String, Object)
            Dim result As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each info In GetGlobalVariables(-1).Values
                result(info.VarName) = info.Value
            Next
            Return result
        End Function

#End Region

#Region "WBS variables (table LocalVars)"

        ''' <summary>The last WBS item whose variables the bottom pane of the minutes read, and its WBV_QEVAL.</summary>
        Public Property lastwBVVariablesQueriedForMinutesBottom As String = ""
        Public Property lastQEvalGotForMinutesBottom As Double

        ''' <summary>Forgets the WBS variables read for the bottom pane of the minutes.</summary>
        Public Sub resetBufferForWBSVariables()
            lastwBVVariablesQueriedForMinutesBottom = ""
            lastQEvalGotForMinutesBottom = 0
        End Sub

        ''' <summary>
        ''' The WBS variables of a branch or task (keyed by name). Unless IgnoreInherited, those of the
        ''' parent branches are included (a variable of the item itself hides one of a parent).
        ''' </summary>
        Public Function GetWBSVariablesForBranchOrTask(HexID As String, Optional IgnoreInherited As Boolean = False, Optional Version As Integer = -1, Optional WithWritingInfo As Boolean = False) As Dictionary(Of String, WBSVarInfo)
            Dim result As New Dictionary(Of String, WBSVarInfo)(StringComparer.OrdinalIgnoreCase)
            Dim items As New List(Of String)
            If IgnoreInherited OrElse HexID.Length <> 24 OrElse HexID.StartsWith("Y") OrElse HexID.StartsWith("Z") Then
                items.Add(HexID)
            Else
                ' From the top of the tree down to the item, so nearer items override.
                Dim level As Integer = SignificantLevelOf(HexID)
                For i As Integer = 1 To level
                    items.Add(HexID.Substring(0, i * 3).PadRight(24, "0"c))
                Next
            End If
            For Each item In items
                Using dt = GetDataTable("SELECT l.* FROM LocalVars l INNER JOIN BoQ b ON b.RowID = l.IDInWBS WHERE b.ProgressStatementItBelongs = @Version AND b.BoQHexIndex = @Hex AND l.VarName <> ''",
                                        P("@Version", VersionOf(Version)), P("@Hex", item))
                    For Each row As DataRow In dt.Rows
                        Dim kind = KindOfVarType(CType(CInt(row("VarType")), EGlobalVarType))
                        Dim info As New WBSVarInfo With {.HexIDItBelongs = item, .VarName = CStr(row("VarName")), .VarType = kind}
                        Select Case kind
                            Case EGlobalVarType.Double : info.Value = CDbl(row("VarNumber"))
                            Case EGlobalVarType.Date : info.Value = Common.DateTimeFromJulianDay(CDbl(row("VarNumber")))
                            Case Else : info.Value = CStr(row("VarText"))
                        End Select
                        If WithWritingInfo Then
                            info.addressWrittingIt = CStr(row("AddressWrittingIt"))
                            info.gUIDOFWorkbookWrittingIt = CStr(row("WorkbookWrittingIt"))
                        End If
                        result(info.VarName) = info
                    Next
                End Using
            Next
            Return result
        End Function

        ''' <summary>Writes a WBS variable on a branch or task (created when missing). Returns False when the item does not exist.</summary>
        Public Function WriteWBSVariableToBranchOrTask(Variable As WBSVarInfo, HexID As String, Optional Interactive As Boolean = False, Optional ByRef Canceled As Boolean = False) As Boolean
            Canceled = False
            Dim rowID = GetRowIDOfTask(HexID)
            If rowID < 0 Then Return False
            Dim kind = KindOfVarType(Variable.VarType)
            Dim text As String = ""
            Dim number As Double = 0
            Select Case kind
                Case EGlobalVarType.Double : number = If(Variable.Value Is Nothing OrElse CStr(Variable.Value) = "", 0, CDbl(Variable.Value))
                Case EGlobalVarType.Date : number = If(Variable.Value Is Nothing, 2415020.5, Common.JulianDayFromDateTime(CDate(Variable.Value)))
                Case Else : text = If(Variable.Value Is Nothing, "", CStr(Variable.Value))
            End Select
            ExecSql("INSERT OR REPLACE INTO LocalVars (IDInWBS, VarName, VarType, VarText, VarNumber, AddressWrittingIt, WorkbookWrittingIt) VALUES (@ID, @Name, @Type, @Text, @Number, @Address, @Workbook)",
                    P("@ID", rowID), P("@Name", Variable.VarName), P("@Type", CInt(kind)), P("@Text", text), P("@Number", number),
                    P("@Address", If(Variable.addressWrittingIt, "")), P("@Workbook", If(Variable.gUIDOFWorkbookWrittingIt, "")))
            resetBufferForWBSVariables()
            mustrecord = True
            Return True
        End Function

        ''' <summary>Removes a WBS variable of a branch or task (not the inherited ones).</summary>
        Public Sub RemoveWBSVariableFromBranchOrTask(VarName As String, HexID As String)
            ExecSql("DELETE FROM LocalVars WHERE VarName = @Name AND IDInWBS IN (SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex)",
                    P("@Name", VarName), P("@Version", ProgressStatement), P("@Hex", HexID))
            resetBufferForWBSVariables()
            mustrecord = True
        End Sub

        ''' <summary>The WBS items of the branch (hex indexes) that have WBS variables of their own.</summary>
        Public Function GetHasWBSVariables(Optional HexID As String = "") As List(Of String)
            Dim result As New List(Of String)
            Using dt = GetDataTable("SELECT b.BoQHexIndex, (SELECT COUNT(*) FROM LocalVars l WHERE l.IDInWBS = b.RowID AND l.VarName <> '') AS NbVars FROM BoQ b " &
                                    "WHERE b.ProgressStatementItBelongs = @Version AND b.BoQHexIndex LIKE @Branch",
                                    P("@Version", ProgressStatement), P("@Branch", SignificantPartOf(HexID) & "%"))
                For Each row As DataRow In dt.Rows
                    If CLng(row(1)) > 0 Then result.Add(CStr(row(0)))
                Next
            End Using
            Return result
        End Function

        ''' <summary>The WBS items of the branch (hex indexes) that have a variables workbook (free column _VariablesWorkbook).</summary>
        Public Function GetHasVariablesWorkbook(Optional HexID As String = "") As List(Of String)
            Dim result As New List(Of String)
            Using dt = GetDataTable("SELECT b.BoQHexIndex, (SELECT COUNT(*) FROM DataBoQFreeCols d WHERE d.IDInBoQ = b.RowID AND d.ColumnID = '_VariablesWorkbook') AS NbBooks FROM BoQ b " &
                                    "WHERE b.ProgressStatementItBelongs = @Version AND b.BoQHexIndex LIKE @Branch",
                                    P("@Version", ProgressStatement), P("@Branch", SignificantPartOf(HexID) & "%"))
                For Each row As DataRow In dt.Rows
                    If CLng(row(1)) > 0 Then result.Add(CStr(row(0)))
                Next
            End Using
            Return result
        End Function

        ''' <summary>True when the current user may edit the WBS variables of the item (in a child estimate: only on owned items).</summary>
        Public Function CanEditWBSVariablesForTask(HexID As String) As Boolean
            If VersionFrozen Then Return False
            If UserPath = "" Then Return True
            Dim owner = Scalar("SELECT BoQTheTaskOwner FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", HexID))
            Return owner IsNot Nothing AndAlso CStr(owner).StartsWith(UserPath, StringComparison.OrdinalIgnoreCase)
        End Function

#End Region

    End Class

End Namespace
