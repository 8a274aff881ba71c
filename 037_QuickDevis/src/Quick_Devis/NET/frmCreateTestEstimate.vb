' Fills the estimate of an open frmEstimate with generated test data sized by the counts typed
' into the form. On OK, btnOK_Click reads the counts and empties the minute and task tables inside
' one transaction. It then re-initializes the estimate, adds extra material and workforce sets and
' list columns, and writes kind codes into the overhead workbook sheets. It then walks a task tree
' up to five levels deep, calling createTask for each node. createTask inserts the BoQ row and,
' for leaf tasks, the minute lines with their material, workforce and list values, using
' form-level counters that both methods share.
Imports System.Data.SQLite
Imports System.Threading
Imports QDAPI
Imports PrideDex
Imports LorsaTro.Common.Lib
Imports Ixdaza.CommonApi
Namespace Quick_Devis.NET
Public Class frmCreateTestEstimate
    Dim estimate As Estimate
    ''' <summary>
    ''' Counts read from the text boxes on each OK click; they size the loops in btnOK_Click and the
    ''' code cycles in createTask.
    ''' </summary>
    Dim Tasks1, Tasks2, Tasks3, Tasks4, Tasks5, Minutes, MTSets As Integer
    Dim WFSets, Lists, XTFields, MTKinds, WFKinds, ListKinds, Families As Integer
    Dim Manufacturers, Suppliers, UserDefineds As Integer
    ''' <summary>
    ''' PosOnScreen and RowID are reset on each OK click and advanced by createTask: PosOnScreen
    ''' once per task, RowID once per minute row, header rows included.
    ''' </summary>
    Dim PosOnScreen As Integer = 2
    Dim RowID As Integer = 1
    ''' <summary>
    ''' Current position of each cycling code. Unlike PosOnScreen and RowID these are not reset in
    ''' btnOK_Click, so a second run continues from where the first stopped.
    ''' </summary>
    Dim Family As Integer = 1
    Dim Manufacturer As Integer = 1
    Dim Supplier As Integer = 1
    Dim Userfield As Integer = 1
    Dim Reference As Integer = 1
    Dim MTKind As Integer = 1
    Dim WFKind As Integer = 1
    Dim ListKind As Integer = 1
    Private frmestimate As frmEstimate
    ''' <summary>
    ''' Keeps the calling form for the final Reindex and works directly on its MatchingEstimate.
    ''' </summary>
    Public Sub New(estimate As frmEstimate)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.frmestimate = estimate
        Me.estimate = Me.frmestimate.MatchingEstimate
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            PosOnScreen = 2
            RowID = 1
            ' CInt throws on empty or non-numeric text, so a bad entry jumps to the Catch block
            ' before any table is touched.
            Tasks1 = CInt(txtTask1.Text)
            Tasks2 = CInt(txtTask2.Text)
            Tasks3 = CInt(txtTask3.Text)
            Tasks4 = CInt(txtTask4.Text)
            Tasks5 = CInt(txtTask5.Text)
            Minutes = CInt(txtMinutes.Text)
            MTSets = CInt(txtMaterialSets.Text)
            WFSets = CInt(txtWorkforceSets.Text)
            Lists = CInt(txtNrLists.Text)
            XTFields = CInt(txtExtendedFields.Text)
            MTKinds = CInt(txtMaterialKinds.Text)
            WFKinds = CInt(txtWorkforceKinds.Text)
            ListKinds = CInt(txtListKinds.Text)
            Families = CInt(txtFamilies.Text)
            Manufacturers = CInt(txtManufacturers.Text)
            Suppliers = CInt(txtSuplliers.Text)
            UserDefineds = CInt(txtUserDefined.Text)
            ' Everything from here to CommitTransaction is one transaction; any exception,
            ' including one rethrown by createTask, ends in the rollback in the Catch block.
            estimate.BeginTransaction("", False)
            Dim Command As New SQLiteCommand("", estimate.EstimateConnection)
            ' Both minute tables are cleared before Initialize. All BoQ task rows are deleted,
            ' parents as well as minutes, except the root task when it is a parent.
            Command.CommandText = "Delete from Minutes"
            Command.ExecuteNonQuery()
            Command.CommandText = "Delete From BoQ Where BoQIsAMinute = 1 Or BoQHexIndex <> @Root"
            Command.Parameters.AddWithValue("@Root", QDAPI.Estimate.RootTaskIndex)
            Command.ExecuteNonQuery()
            Command.Dispose()
            estimate.Initialize(False)
            ' Set 1 is the base set that the later loops address as MATERIAL and sheet Material,
            ' so only sets 2 onward are added, for example code MAT002 with the name Material 002
            ' that is later used to look up its overhead worksheet.
            For I As Integer = 2 To MTSets
                estimate.SetOfFieldAdd("MAT" & Format(I, "000"), "Material " & Format(I, "000"), "Material " & Format(I, "000"), "MATERIAL", Nothing)
            Next
            ' Same scheme as the material sets: WORKFORCE and sheet Workforce for set 1, then
            ' WF002 with Workforce 002 and so on.
            For I As Integer = 2 To WFSets
                estimate.SetOfFieldAdd("WF" & Format(I, "000"), "Workforce " & Format(I, "000"), "Workforce " & Format(I, "000"), "WORKFORCE", Nothing)
            Next
            If Lists > 0 Then
                Dim Collection As New Dictionary(Of String, ColumnDefiner)
                For J As Integer = 1 To Lists
                    ' Most properties first get neutral defaults. The assignments after the second
                    ' SystemPositionOfField set AllowEntry, ColumnId, FieldFormat, ListBox and
                    ' NumberFormat again, and being later they win, making each column an editable
                    ' text list stored in DataMinutesExtended.TextValue.
                    Dim Column As New ColumnDefiner
                    With Column
                        .DontTakeWhileSortingNoms = 0
                        .SharedField = 0
                        .DefaultValueTextField = ""
                        .DefaultValueNumericField = 0
                        .FieldBehavior = ""
                        .Allowed = 1
                        .AllowedInBottom = 1
                        ._AllowEntry = 0
                        .BackColor = Color.White
                        .ForeColor = Color.Black
                        .FormulaOnGroups = ""
                        .HAlign = ColumnHalign.Left
                        .VAlign = ColumnValign.Bottom
                        .ColumnId = ""
                        .HardColumnName = ""
                        .HideInEstimate = 0
                        .HideInProgress = 0
                        .ListBox = 0
                        .ListBoxData = ""
                        .ColumnXLFormula = ""
                        .ReplacementColumnId = ""
                        .NumberFormat = "#,##0.00"
                        .PositionOfField = 0
                        .ShownFieldName = ""
                        .ParentName = ""
                        .Comment = ""
                        .Width = 15
                        .Visible = 1
                        .VisibleInBottom = 1
                        ._ReservedForSystem = False
                        .AccessibleInFreeEdition = True
                        .AccessibleInSmallBusinessEdition = True
                        .AccessibleInEnterpriseEdition = True
                        .FieldFormat = FieldFormat.NumericInput
                        .FieldSize = 0
                        .ForArticles = 1
                        .ForSets = 1
                        .FontName = "Calibri"
                        .FontSize = 11
                        .SystemPositionOfField = 0
                        .SetOfFields = ""
                        .SetOfFieldName = ""
                        .IsPartOfCostPerUnit = 0
                        .IsPartOfSellingPricePerUnit = 0
                        .SystemPositionOfField = 0
                        ._AllowEntry = 1
                        ' ColumnId LIST001, LIST002 and so on is the key createTask writes into
                        ' DataMinutesExtended.ColumnID, and ShownFieldName List 001 is the
                        ' worksheet name filled below.
                        .ColumnId = "LIST" & Format(J, "000")
                        .HardColumnName = "TextValue"
                        .FromWhichTable = FromWhichTableEnum.DataMinutesExtended
                        .UseWhat = UseWhatEnum.Generic
                        .FieldFormat = FieldFormat.TextInput
                        .ListBox = 2
                        .NumberFormat = "@"
                        .ParentName = "Lists"
                        .ShownFieldName = "List " & Format(J, "000")
                    End With
                    Collection.Add(Column.ColumnId, Column)
                Next
                estimate.FieldsAdd(Collection)
            End If
            Dim Worksheet As SpreadsheetGear.IWorksheet
            ' Each material sheet is sized to MTKinds+1 rows and gets codes in column 0 from row
            ' index 12. For example, MTKinds=3 puts MT001, MT002 and MT003 at indexes 12 to 14;
            ' these are the MaterialKindID values createTask cycles through. The sheet is
            ' unprotected only while writing.
            For I As Integer = 1 To MTSets
                Dim MTName = "Material " & Format(I, "000")
                If I = 1 Then MTName = "Material"
                Worksheet = estimate.GetOverheadWorkbook.Worksheets(MTName)
                estimate.SetNbOfRows(Worksheet, MTKinds + 1)
                Worksheet.Unprotect("")
                For J As Integer = 1 To MTKinds
                    Worksheet.Cells(11 + J, 0).Value = "MT" & Format(J, "000")
                Next
                Worksheet.Protect("")
            Next
            For I As Integer = 1 To WFSets
                Dim WFName = "Workforce " & Format(I, "000")
                If I = 1 Then WFName = "Workforce"
                Worksheet = estimate.GetOverheadWorkbook.Worksheets(WFName)
                estimate.SetNbOfRows(Worksheet, WFKinds + 1)
                Worksheet.Unprotect("")
                ' Each workforce kind gets its code, unit Hour, 1 in column 3, 30 in column 4 and
                ' currency EUR; the code is the TimeKindID that createTask cycles through.
                For J As Integer = 1 To WFKinds
                    Worksheet.Cells(11 + J, 0).Value = "WF" & Format(J, "000")
                    Worksheet.Cells(11 + J, 2).Value = "Hour"
                    Worksheet.Cells(11 + J, 3).Value = 1
                    Worksheet.Cells(11 + J, 4).Value = 30
                    Worksheet.Cells(11 + J, 5).Value = "EUR"

                Next
                Worksheet.Protect("")
            Next
            ' List sheets are looked up by the ShownFieldName given to the list columns above, so
            ' this loop relies on FieldsAdd having run first.
            For I As Integer = 1 To Lists
                Dim ListName = "List " & Format(I, "000")
                Worksheet = estimate.GetOverheadWorkbook.Worksheets(ListName)
                estimate.SetNbOfRows(Worksheet, ListKinds + 1)
                Worksheet.Unprotect("")
                For J As Integer = 1 To ListKinds
                    Worksheet.Cells(11 + J, 0).Value = "LST" & Format(J, "000")
                Next
                Worksheet.Protect("")
            Next

            ' Task indexes are the level-1 prefix 001 plus one three-digit segment per level,
            ' padded with zeros to 24 characters. Example: I=1 and J=0 give Task2 001002001,
            ' stored as that text followed by 15 zeros, with label 2.1.
            For I As Integer = 0 To Tasks1 - 1
                Dim Task1 = "001" & Format(I + 1, "000")
                Dim Task1Padd = Task1.PadRight(24, "0")
                Dim Task1Label = CStr(I + 1)
                ' A node is a minute (IsMinute 1) only when the next level's count is 0, and then
                ' Continue For skips the deeper loops; level 5 is always a leaf.
                createTask(Task1Padd, Task1Label, IIf(Tasks2 = 0, 1, 0))
                If Tasks2 = 0 Then Continue For
                For J As Integer = 0 To Tasks2 - 1
                    Dim Task2 = Task1 & Format(J + 1, "000")
                    Dim Task2Padd = Task2.PadRight(24, "0")
                    Dim Task2Label = Task1Label & "." & CStr(J + 1)
                    createTask(Task2Padd, Task2Label, IIf(Tasks3 = 0, 1, 0))
                    If Tasks3 = 0 Then Continue For
                    For K As Integer = 0 To Tasks3 - 1
                        Dim Task3 = Task2 & Format(K + 1, "000")
                        Dim Task3Padd = Task3.PadRight(24, "0")
                        Dim Task3Label = Task2Label & "." & CStr(K + 1)
                        createTask(Task3Padd, Task3Label, IIf(Tasks4 = 0, 1, 0))
                        If Tasks4 = 0 Then Continue For
                        For L As Integer = 0 To Tasks4 - 1
                            Dim Task4 = Task3 & Format(L + 1, "000")
                            Dim Task4Padd = Task4.PadRight(24, "0")
                            Dim Task4Label = Task3Label & "." & CStr(L + 1)
                            createTask(Task4Padd, Task4Label, IIf(Tasks5 = 0, 1, 0))
                            If Tasks5 = 0 Then Continue For
                            For M As Integer = 0 To Tasks5 - 1
                                ' Five levels use 18 of the 24 characters, so padding always
                                ' leaves trailing zeros.
                                Dim Task5 = Task4 & Format(M + 1, "000")
                                Dim Task5Padd = Task5.PadRight(24, "0")
                                Dim Task5Label = Task4Label & "." & CStr(M + 1)
                                createTask(Task5Padd, Task5Label, 1)
                            Next
                        Next
                    Next
                Next
            Next
            ' Commit comes first, then the estimate rechecks return columns and stores the
            ' overhead workbook edited above, and the parent form is reindexed.
            estimate.CommitTransaction(False, False)
            estimate.CheckReturnColumns(Nothing)
            estimate.OverheadVerifyAndStore(estimate.GetOverheadWorkbook, Nothing, False, False)
            frmestimate.Reindex(True)
            Me.Close()
        Catch ex As Exception
            estimate.RollbackTransaction(False)
            MyError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Inserts one BoQ task row at the current PosOnScreen. For a leaf it then adds a TASK HEADER
    ''' minute row with line number 0, followed by Minutes numbered lines, each tied to its
    ''' material, workforce and list rows through the shared RowID.
    ''' </summary>
    Private Sub createTask(TaskIndex As String, Label As String, IsMinute As Integer)
        Using Command As New SQLiteCommand("", estimate.EstimateConnection)
        Thread.Sleep(1)
        ' A failed insert is passed on to the caller, which rolls back the transaction.
        Do
            ' The loop body runs once, since Exit Do follows a successful insert and the Catch
            ' rethrows.
            Try
                ' The task index fills both BoQHexIndex and BOQLinkedToParent, the GUID is 16
                ' random bytes in hex from SQLite's RANDOMBLOB, and every task gets quantity 1.
                Command.CommandText = "INSERT INTO BoQ (BoQGuid, BoQHexIndex, BOQLinkedToParent, BoQLabel, BoQIsAMinute, BoQPosOnScreen, BoQQuantity) Values(HEX(RANDOMBLOB(16)),@TaskIndex,@TaskIndex, @Label, @IsMinute, @PosOnScreen, 1)"
                Command.Parameters.Clear()
                Command.Parameters.AddWithValue("@TaskIndex", TaskIndex)
                Command.Parameters.AddWithValue("@Label", Label)
                Command.Parameters.AddWithValue("@IsMinute", IsMinute)
                Command.Parameters.AddWithValue("@PosOnScreen", PosOnScreen)
                Command.ExecuteNonQuery()
            Catch ex As Exception
                Throw
            End Try
            Exit Do
        Loop
        ' PosOnScreen advances for parents and leaves alike, so positions follow the depth-first
        ' creation order.
        PosOnScreen += 1
        If IsMinute = 0 Then Exit Sub
        Command.CommandText = "INSERT INTO Minutes (Guid, RowID, TaskIndex, LineNumber, Description) Values (HEX(RANDOMBLOB(16)),@RowID, @TaskIndex, 0, 'TASK HEADER')"
        Command.Parameters.Clear()
        Command.Parameters.AddWithValue("@RowID", RowID)
        Command.Parameters.AddWithValue("@TaskIndex", TaskIndex)
        Command.ExecuteNonQuery()
        RowID += 1
        ' Each minute line gets quantity 10 and codes from the shared counters. Example with
        ' Families=3: successive lines get FAM_001, FAM_002, FAM_003, FAM_001, continuing across
        ' tasks. A count of 0 or 1 keeps the code at 001.
        For I As Integer = 1 To Minutes
            Command.CommandText = "INSERT INTO Minutes (Guid, RowID, TaskIndex, LineNumber, Quantity, Family, Manufacturer, Supplier, UserDefinedField, Reference) Values (HEX(RANDOMBLOB(16)),@RowID, @TaskIndex, @LineNumber, 10, @Family, @Manufacturer, @Supplier, @UserDefinedField, @Reference)"
            Command.Parameters.Clear()
            Command.Parameters.AddWithValue("@RowID", RowID)
            Command.Parameters.AddWithValue("@TaskIndex", TaskIndex)
            Command.Parameters.AddWithValue("@LineNumber", I)
            Command.Parameters.AddWithValue("@Family", "FAM_" & Format(Family, "000"))
            Command.Parameters.AddWithValue("@Manufacturer", "MAN_" & Format(Manufacturer, "000"))
            Command.Parameters.AddWithValue("@Supplier", "SUP_" & Format(Supplier, "000"))
            Command.Parameters.AddWithValue("@UserDefinedField", "USR_" & Format(Userfield, "000"))
            Command.Parameters.AddWithValue("@Reference", "REF_" & Format(Reference, "0000000"))
            Command.ExecuteNonQuery()
            If Family >= Families Then
                Family = 1
            Else
                Family += 1
            End If
            If Manufacturer >= Manufacturers Then
                Manufacturer = 1
            Else
                Manufacturer += 1
            End If
            If Supplier >= Suppliers Then
                Supplier = 1
            Else
                Supplier += 1
            End If
            If Userfield >= UserDefineds Then
                Userfield = 1
            Else
                Userfield += 1
            End If
            ' Without the check box every line carries the same reference, REF_0000001 on a first
            ' run or the value left by an earlier run.
            If chkReferences.Checked Then
                Reference += 1
            End If
            ' One DataMinutesMT row is written per material set, each at cost 100 EUR. All sets of
            ' one line share the same kind, and MTKind advances once per line, not once per set.
            For J As Integer = 1 To MTSets
                Dim MTSet = "MAT" & Format(J, "000")
                If J = 1 Then MTSet = "MATERIAL"
                Command.CommandText = "INSERT INTO DataMinutesMT (SetOfFields, IDInMinutes,CostPerUnitMT,CurrencyMT,MaterialKindID) Values(@SetOfFields, @RowID, 100, 'EUR', @MaterialKindID)"
                Command.Parameters.Clear()
                Command.Parameters.AddWithValue("@SetOfFields", MTSet)
                Command.Parameters.AddWithValue("@RowID", RowID)
                Command.Parameters.AddWithValue("@MaterialKindID", "MT" & Format(MTKind, "000"))
                Command.ExecuteNonQuery()
            Next
            If MTKind >= MTKinds Then
                MTKind = 1
            Else
                MTKind += 1
            End If
            ' One DataMinutesWF row per workforce set with time 10; as with materials, WFKind
            ' advances once per line.
            For J As Integer = 1 To WFSets
                Dim WFSet = "WF" & Format(J, "000")
                If J = 1 Then WFSet = "WORKFORCE"
                Command.CommandText = "INSERT INTO DataMinutesWF (SetOfFields, IDInMinutes,TimePerUnit,TimeKindID) Values(@SetOfFields, @RowID, 10, @TimeKindID)"
                Command.Parameters.Clear()
                Command.Parameters.AddWithValue("@SetOfFields", WFSet)
                Command.Parameters.AddWithValue("@RowID", RowID)
                Command.Parameters.AddWithValue("@TimeKindID", "WF" & Format(WFKind, "000"))
                Command.ExecuteNonQuery()
            Next
            If WFKind >= WFKinds Then
                WFKind = 1
            Else
                WFKind += 1
            End If
            ' ColumnID LIST001 and onward matches the columns added in btnOK_Click, and TextValue
            ' is one of the LST codes written to the list sheets.
            For J As Integer = 1 To Lists
                Dim ListsName = "LIST" & Format(J, "000")
                Command.CommandText = "INSERT INTO DataMinutesExtended (ColumnID, IDInMinutes, TextValue) Values(@ColumnID, @RowID, @TextValue)"
                Command.Parameters.Clear()
                Command.Parameters.AddWithValue("@ColumnID", ListsName)
                Command.Parameters.AddWithValue("@RowID", RowID)
                Command.Parameters.AddWithValue("@TextValue", "LST" & Format(ListKind, "000"))
                Command.ExecuteNonQuery()
            Next
            If ListKind >= ListKinds Then
                ListKind = 1
            Else
                ListKind += 1
            End If
            ' RowID moves on only after all data rows of this line have used it, so each line's
            ' IDInMinutes is distinct.
            RowID += 1
        Next
        End Using
    End Sub
    ''' <summary>
    ''' Closes without touching the estimate or opening a transaction.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
