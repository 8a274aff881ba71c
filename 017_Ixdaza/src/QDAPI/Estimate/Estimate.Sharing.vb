Imports System.Data
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "Users of a shared estimate (table UserNames)"

        ''' <summary>The users of the shared estimate, filtered by their level compared with the user of this file.</summary>
        Public Function GetUserInfo(Which As UserInfoSelection) As List(Of UserInfo)
            Dim result As New List(Of UserInfo)
            Dim current = UserPath
            Using dt = GetDataTable("SELECT UserName, UserPath, Protected FROM UserNames ORDER BY UserName")
                For Each row As DataRow In dt.Rows
                    Dim name = CStr(row("UserName"))
                    Dim take As Boolean
                    Select Case Which
                        Case UserInfoSelection.CurrentLevelOnly
                            take = name.StartsWith(current, StringComparison.OrdinalIgnoreCase) AndAlso name.Substring(current.Length).TrimEnd("\"c).IndexOf("\"c) < 0
                        Case UserInfoSelection.CurrentAndAllChildLevels
                            take = name.StartsWith(current, StringComparison.OrdinalIgnoreCase)
                        Case UserInfoSelection.CurrentAndParentLevels
                            take = current.StartsWith(name, StringComparison.OrdinalIgnoreCase) OrElse (name.StartsWith(current, StringComparison.OrdinalIgnoreCase) AndAlso name.Substring(current.Length).TrimEnd("\"c).IndexOf("\"c) < 0)
                        Case Else
                            take = True
                    End Select
                    If take Then result.Add(New UserInfo With {.UserName = name, .UserPath = CStr(row("UserPath")), .IsProtected = CLng(row("Protected")) <> 0})
                Next
            End Using
            Return result
        End Function

        ''' <summary>A path with the variables of the user (%USERNAME%, %USERPROFILE%, ...) replaced.</summary>
        Public Function AdaptPathWithUserNameInternal(Path As String) As String
            If String.IsNullOrEmpty(Path) Then Return ""
            Return Environment.ExpandEnvironmentVariables(Path)
        End Function

        ''' <summary>
        ''' In a child estimate: removes the items owned by nobody of the user's path (items with an
        ''' owned item below them stay). With Transparency the items stay and only their minutes are emptied.
        ''' </summary>
        Public Sub DeleteNotOwnedTasks(User As String, Transparency As Boolean)
            Dim owned = BeginOwnTransaction()
            Try
                Using dt = GetDataTable("SELECT BoQHexIndex, BoQTheTaskOwner FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 AND LENGTH(BoQHexIndex) = 24 ORDER BY BoQHexIndex DESC",
                                        P("@Version", ProgressStatement))
                    Dim ownedPrefixes = dt.Rows.Cast(Of DataRow).Where(Function(r) CStr(r(1)).StartsWith(User, StringComparison.OrdinalIgnoreCase)).Select(Function(r) SignificantPartOf(CStr(r(0)))).ToList()
                    For Each row As DataRow In dt.Rows
                        Dim item = CStr(row(0))
                        If SignificantLevelOf(item) <= 1 Then Continue For
                        Dim prefix = SignificantPartOf(item)
                        ' Kept: owned, below an owned item, or above one.
                        If ownedPrefixes.Any(Function(o) o.StartsWith(prefix) OrElse prefix.StartsWith(o)) Then Continue For
                        If GetRowIDOfTask(item) < 0 Then Continue For
                        If Transparency Then
                            DeleteMinuteRows(item, 1)
                        Else
                            DeleteTask(item, False, False, False)
                        End If
                    Next
                End Using
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
        End Sub

        Private Sub CleanUpFreeColumnOfUnshared(columnID As String)
            ExecSql("DELETE FROM DataBoQFreeCols WHERE ColumnID = @Column AND IDInBoQ IN (SELECT RowID FROM BoQ WHERE BoQTheTaskOwner = '')", P("@Column", columnID))
        End Sub

        ''' <summary>Removes the merging dates of the items no child owns any more.</summary>
        Public Sub CleanUpMergingDates()
            CleanUpFreeColumnOfUnshared("_MergingDate")
        End Sub

        ''' <summary>Removes the merged versions of the items no child owns any more.</summary>
        Public Sub CleanUpMergingVersions()
            CleanUpFreeColumnOfUnshared("_MergingVersion")
        End Sub

        ''' <summary>Removes the source files of merges of the items no child owns any more.</summary>
        Public Sub CleanUpMergingSourceFiles()
            CleanUpFreeColumnOfUnshared("_SourceFile")
        End Sub

#End Region

#Region "Numbering of the WBS"

        ''' <summary>The rules the WBS is numbered with, kept in the estimate (the defaults until they are set).</summary>
        Public Property NumberingArray As NumberingRules
            Get
                Return NumberingRules.FromStorageString(GetInformationText("NumberingRules"))
            End Get
            Set(value As NumberingRules)
                SetInformation("NumberingRules", 0, value.ToStorageString())
            End Set
        End Property

        ''' <summary>
        ''' Numbers the items of the WBS from StartingTaskIndex on (the whole WBS when empty): each item
        ''' gets StartingText followed by its place among its brothers at each level, as the rules write it ("1.2.3").
        ''' </summary>
        Public Sub RenumberBoq(Rules As NumberingRules, Optional StartingText As String = "", Optional StartingTaskIndex As String = "")
            Dim prefix = If(String.IsNullOrEmpty(StartingTaskIndex), "", SignificantPartOf(ResolveTaskKey(StartingTaskIndex)))
            Using dt = GetDataTable("SELECT RowID, BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 AND LENGTH(BoQHexIndex) = 24 ORDER BY BoQPosOnScreen, BoQHexIndex",
                                    P("@Version", ProgressStatement))
                Dim counters(8) As Integer
                Dim lastLevel As Integer = 0
                For Each row As DataRow In dt.Rows
                    Dim item = CStr(row(1))
                    Dim level = SignificantLevelOf(item)
                    If level < 1 Then Continue For
                    If level > lastLevel Then
                        For l As Integer = lastLevel + 1 To level
                            counters(l) = 0
                        Next
                    End If
                    counters(level) += 1
                    lastLevel = level
                    If prefix <> "" AndAlso Not item.StartsWith(prefix) Then Continue For
                    ExecSql("UPDATE BoQ SET BoQLabel = @Label WHERE RowID = @RowID", P("@Label", Rules.GetLabel(counters, level, StartingText)), P("@RowID", row(0)))
                Next
            End Using
            mustrecord = True
        End Sub

        ''' <summary>Writes back labels (hex index -> label), as the undo of a numbering kept them.</summary>
        Public Sub RenumberBoqWithData(Labels As Dictionary(Of String, String), Optional StartingTaskIndex As String = "")
            If Labels Is Nothing Then Return
            For Each pair In Labels
                ExecSql("UPDATE BoQ SET BoQLabel = @Label WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Label", If(pair.Value, "")), P("@Version", ProgressStatement), P("@Hex", pair.Key))
            Next
            mustrecord = True
        End Sub

#End Region

#Region "WBS sheet and WBS variable workbooks"

        ''' <summary>The position written after "$" in a column name (for example 3 in "Field$3"); -1 when none.</summary>
        Public Function GetPosition(ColumnName As String) As Integer
            Dim extension = GetExtension(ColumnName).TrimStart("$"c).TrimStart("_"c)
            Dim position As Integer
            If Integer.TryParse(extension, position) Then Return position
            Return -1
        End Function

        ''' <summary>
        ''' Writes the owner and the guid of the WBS items into their columns (_Owner, _MergeId) of the
        ''' expanded WBS sheet (rows found by the index in column 220); only the item of Guid when given.
        ''' </summary>
        Public Sub AdaptOwnerAndGuidInExpanded(Optional Guid As String = "")
            Dim sheet = GetWBSWorkbook(-1).Worksheets(1)
            Dim used = sheet.UsedRange
            Dim lastRow = used.Row + used.RowCount - 1
            Dim lastColumn = Math.Min(used.Column + used.ColumnCount - 1, 219)
            Dim ownerColumn As Integer = -1, guidColumn As Integer = -1
            For c As Integer = 0 To lastColumn
                Select Case sheet.Cells(7, c).Text
                    Case "_Owner" : ownerColumn = c
                    Case "_MergeId" : guidColumn = c
                End Select
            Next
            If ownerColumn < 0 AndAlso guidColumn < 0 Then Return
            Dim items As New Dictionary(Of String, DataRow)
            Using dt = GetDataTable("SELECT BoQHexIndex, BoQTheTaskOwner, BoQGuid FROM BoQ WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
                For Each row As DataRow In dt.Rows
                    items(CStr(row(0))) = row
                Next
            End Using
            For r As Integer = 0 To lastRow
                Dim row As DataRow = Nothing
                If Not items.TryGetValue(sheet.Cells(r, 220).Text, row) Then Continue For
                If Guid <> "" AndAlso CStr(row(2)) <> Guid Then Continue For
                If ownerColumn >= 0 Then sheet.Cells(r, ownerColumn).Value = CStr(row(1)).Replace(UserPath, "")
                If guidColumn >= 0 Then sheet.Cells(r, guidColumn).Value = CStr(row(2))
            Next
        End Sub

        ''' <summary>
        ''' Computes the variables workbooks of the WBS items from the top of the tree down: each
        ''' workbook gets the global variables and the WBS variables of its item as names, is
        ''' calculated, and the WBS variables it writes are read back from their cells.
        ''' </summary>
        Public Sub ComputeAllWBSVarsWorkbooksFromTopToBottom()
            Using dt = GetDataTable("SELECT b.BoQHexIndex, b.BoQGuid, d.Anydocument FROM DataBoQFreeCols d INNER JOIN BoQ b ON b.RowID = d.IDInBoQ " &
                                    "WHERE b.ProgressStatementItBelongs = @Version AND d.ColumnID = '_VariablesWorkbook' AND d.Anydocument IS NOT NULL ORDER BY b.BoQHexIndex",
                                    P("@Version", ProgressStatement))
                For Each row As DataRow In dt.Rows
                    Dim item = CStr(row(0))
                    Dim workbook As IWorkbook
                    Try
                        workbook = Factory.GetWorkbookSet(Globalization.CultureInfo.CurrentCulture).Workbooks.OpenFromMemory(CType(row(2), Byte()))
                    Catch ex As Exception
                        Continue For
                    End Try
                    FillWorkBookWithGlobalVariables(workbook)
                    Dim variables = GetWBSVariablesForBranchOrTask(item, False, -1, True)
                    For Each v In variables.Values
                        Dim name As IName = workbook.Names(v.VarName)
                        If name Is Nothing Then name = workbook.Names.Add(v.VarName, "=0")
                        If v.VarType = EGlobalVarType.String Then Common.WriteNameWithString(name, CStr(v.Value)) Else If v.VarType = EGlobalVarType.Date Then Common.WriteNameWithValue(name, CDate(v.Value).ToOADate(), False) Else Common.WriteNameWithValue(name, CDbl(v.Value), False)
                    Next
                    workbook.WorkbookSet.Calculate()
                    For Each v In variables.Values
                        If v.HexIDItBelongs <> item OrElse v.addressWrittingIt = "" OrElse v.gUIDOFWorkbookWrittingIt <> CStr(row(1)) Then Continue For
                        Dim cell As IRange
                        Try
                            cell = workbook.Worksheets(0).Range(v.addressWrittingIt)
                        Catch ex As Exception
                            Continue For
                        End Try
                        v.Value = If(v.VarType = EGlobalVarType.String, CObj(cell.Text), cell.Value)
                        WriteWBSVariableToBranchOrTask(v, item)
                    Next
                Next
            End Using
        End Sub

#End Region

    End Class

End Namespace
