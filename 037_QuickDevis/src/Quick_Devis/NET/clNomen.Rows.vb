Imports System.Data.SQLite
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class clNomen

#Region "System columns of the rows"
    ' The hidden columns a row of the nomenclatures keeps (FillSystemInfoInGroupedRow and the
    ' detail rows write them): the number of rows it stands for, the task and the line of a single
    ' row, the kind of the row (1 a row, 2 a detail of an expanded group), the row in the database,
    ' the QDV type (2 a row of the database of the estimate), the line of such a row, the key in the
    ' Gantt chart or the WBS, the item of the WBS.
    Private Const COL_Nomen_RowCount As Integer = 1000
    Private Const COL_Nomen_RowId As Integer = 1001
    Private Const COL_Nomen_BaseLineNumber As Integer = 1002
    Private Const COL_Nomen_LineNumber As Integer = 1003
    Private Const COL_NOMEN_Minutes_LineExpansion As Integer = 1005
    Private Const COL_NOMEN_Minutes_BaseLineNumber As Integer = 1006
#End Region

#Region "Temporary tables of the rows being refreshed or expanded"
    ''' <summary>
    ''' The minute rows a row of the sheet stands for: the references kept for it when it was
    ''' filled (a group), else the row itself as its system columns give it.
    ''' </summary>
    Private Function GetReferencesOfRow(Row As Integer) As IEnumerable(Of QDAPI.Estimate.TaskReference)
        If taskreferences.ContainsKey(Row) Then Return taskreferences(Row).Values
        Dim Reference As New QDAPI.Estimate.TaskReference
        Reference.Taskindex = Cells(Row, 1001).Text
        Reference.Linenumber = CInt(Cells(Row, 1002).Number)
        Reference.RowIDInBase = CLng(Cells(Row, 1004).Number)
        Reference.BaseLineNumber = CInt(Cells(Row, 1006).Number)
        Reference.KeyInGanttOrWBS = wsheet.Cells(Row, 1007).Text
        Reference.BoQHexIndex = Cells(Row, 1008).Text
        Return {Reference}
    End Function

    ''' <summary>
    ''' NomenclaturesTemp: the minute rows of a row of the sheet (item of the WBS, task, line, key
    ''' in the Gantt chart or the WBS, row in the database), which the queries of a refresh or an
    ''' expansion join.
    ''' </summary>
    Private Sub CreateNomenclaturesTemp(Row As Integer)
        Using cmd As New SQLiteCommand("DROP TABLE IF EXISTS NomenclaturesTemp", estimate.EstimateConnection)
            cmd.ExecuteNonQuery()
            cmd.CommandText = "CREATE TEMP TABLE NomenclaturesTemp (BOQHexIndex TEXT, TaskIndex TEXT, LineNumber INTEGER, KeyInGanttOrWBS TEXT, RowIDInBase INTEGER)"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "INSERT INTO NomenclaturesTemp (BOQHexIndex, TaskIndex, LineNumber, KeyInGanttOrWBS, RowIDInBase) VALUES (@BoQHexIndex, @TaskIndex, @LineNumber, @Key, @RowID)"
            For Each Reference In GetReferencesOfRow(Row)
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@BoQHexIndex", Reference.BoQHexIndex)
                cmd.Parameters.AddWithValue("@TaskIndex", Reference.Taskindex)
                cmd.Parameters.AddWithValue("@LineNumber", Reference.Linenumber)
                cmd.Parameters.AddWithValue("@Key", Reference.KeyInGanttOrWBS)
                cmd.Parameters.AddWithValue("@RowID", Reference.RowIDInBase)
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' NomenclaturesTemp1: the lines (task and line) of the minutes of a row of the sheet, once each,
    ''' which the views of an expanded group keep.
    ''' </summary>
    Private Sub CreateNomenclaturesTemp1(Row As Integer)
        Using cmd As New SQLiteCommand("DROP TABLE IF EXISTS NomenclaturesTemp1", estimate.EstimateConnection)
            cmd.ExecuteNonQuery()
            cmd.CommandText = "CREATE TEMP TABLE NomenclaturesTemp1 (TaskIndex TEXT, LineNumber INTEGER, PRIMARY KEY (TaskIndex, LineNumber))"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "INSERT OR IGNORE INTO NomenclaturesTemp1 (TaskIndex, LineNumber) VALUES (@TaskIndex, @LineNumber)"
            For Each Reference In GetReferencesOfRow(Row)
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@TaskIndex", Reference.Taskindex)
                cmd.Parameters.AddWithValue("@LineNumber", Reference.Linenumber)
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub
#End Region

#Region "Formatting of rows and columns"
    ''' <summary>
    ''' Colours the fields (columns 1 to MaxCol) of a row as the minutes colour their rows: by the
    ''' kind of the row and its level in a group.
    ''' </summary>
    Private Sub ColorFieldsInRow(Row As Integer, RowKind As QDAPI.DBidx, Group As QDAPI.GroupIdx)
        If MaxCol <= 0 Then Exit Sub
        wsheet.Cells(Row, 1, Row, MaxCol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(QDAPI.clColorMixer.GetColor(RowKind, Group, QDAPI.ColorIdx.None))
    End Sub

    ''' <summary>
    ''' The horizontal alignment of the selected columns, kept in their definitions for the view.
    ''' </summary>
    Friend Sub ColumnJustify(HorAlign As HAlign)
        If RangeType(Nothing) <> TypeOfRange.Columns OrElse Not GetColumnProfile.Formatting Then Exit Sub
        frmEstimate.UnprotectBOQ()
        Try
            clUndo.BeginTransaction("", Nothing, False)
            For Each r As IRange In wbView.RangeSelection.Areas
                For col As Integer = r.Column To r.Column + r.ColumnCount - 1
                    If Not VarInfoOnPosition.ContainsKey(col) Then Continue For
                    Dim cdef As QDAPI.ColumnDefiner = VarColsNomen(VarInfoOnPosition(col).ColumnID)
                    cdef.HAlign = HorAlign
                    estimate.SetColumnDefinition(ViewForColumnDefs, cdef, False, True, "", True)
                Next
            Next
            clUndo.CommitTransaction(Nothing)
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
        RepaintView(True, True)
    End Sub
#End Region

End Class
End Namespace
