' Manages the list of groups shown in wbView1: creating, deleting and editing groups, sorting by
' header clicks, and marking groups as selected. A group row is selected when its Quantity cell
' holds text, and each selection is mirrored in GroupImage.Articles, which StoreInputFields then
' saves. Data rows run from row 2 to MaxRow, and every routine that adds or removes rows keeps
' MaxRow and the list caption in step. Sheet writes are wrapped in UnprotectWorkbooks and
' ProtectWorkBooks, with the protect call in a Finally block so early exits and errors still
' re-protect. Changes in wbView2 reach ChangesHaveBeenDone, which restarts Timer3 so that bursts
' of edits are handled once.
Imports System.Drawing
Imports System.Windows.Forms
Imports Ixdaza
Imports QDAPI
Imports QDAPI.DSS
Imports System.IO
Imports SpreadsheetGear
Imports System.Web
Imports QDVUserAPI
Imports Ixdaza.EditorConnector
Imports Ixdaza.UserApi

Imports telnonix.Win32.Connector
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports LorsaTro.WorkbookView
Imports MelneRia
Imports QDAPI.ArticleDatabase

Imports SpreadsheetGear.Windows.Forms
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi.WindowReplacements
Imports System.Drawing.Printing

Partial Public Class frmSetManager
    Inherits System.Windows.Forms.Form
    Implements IEditColumns, MelneRia.IMultipleSets, QDVUserAPI.IExecutionContextProvider


    ''' <summary>
    ''' Deletes every row in the current selection from the database and the sheet, after one
    ''' confirmation that shows the count for several rows or the description and reference for a
    ''' single row.
    ''' </summary>
    Private Sub DeleteGroup()

        ' Rows 0 and 1 are header rows, so a selection that starts there does nothing.
        If wbView1.RangeSelection.Row < 2 Then Exit Sub
        UnprotectWorkbooks()
        Try
            Dim RangeList As New SortedList(Of Integer, Integer)
            Dim NrRowsSelected As Integer = 0
            ' Counts the rows across all selected areas, so a selection of rows 3 to 4 plus row 7
            ' gives 3.
            For Each mr As IRange In wbView1.RangeSelection.Areas
                NrRowsSelected = NrRowsSelected + mr.RowCount
            Next
            If NrRowsSelected > 1 Then
                ' Answering No leaves through Exit Sub, but the Finally block still protects the
                ' workbooks again.
                If MsgBox(String.Format(My.Resources.AreYouSureYouWantToDeleteXSets, NrRowsSelected), MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then Exit Sub
            Else
                Dim Description As String = GroupSheet.Cells(wbView1.ActiveCell.Row, ColDescription).Text
                Dim Reference As String = GroupSheet.Cells(wbView1.ActiveCell.Row, ColReference).Text
                If MsgBox(String.Format(My.Resources.AreYouSureYouWantToDeleteSet, Description, Reference), MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then Exit Sub
            End If
            ' Database records are deleted first, while the RowID column can still be read for
            ' each row, and each area's first and last row is recorded for the sheet deletion.
            For Each mr As IRange In wbView1.RangeSelection.Areas
                For r As Integer = mr.Row To mr.Row + mr.RowCount - 1
                    GroupDB.DeleteGroup(GroupValues(r, ColRowID).Number)
                Next
                RangeList.Add(mr.Row, mr.Row + mr.RowCount - 1)
            Next

            ' Deletes areas from the bottom up using the sorted start rows. Removing a lower block
            ' first leaves the row numbers of the blocks above it unchanged.
            For i = RangeList.Count - 1 To 0 Step -1
                GroupSheet.Cells(RangeList.Keys(i), 0, RangeList.Values(i), 0).EntireRow.Delete()
                ' The same cell span is counted again after the deletion, so its RowCount still
                ' equals the number of rows removed. For example, deleting rows 5 to 6 lowers
                ' MaxRow by 2.
                MaxRow -= GroupSheet.Cells(RangeList.Keys(i), 0, RangeList.Values(i), 0).RowCount

            Next
            ' Data rows are 2 to MaxRow, so the group count is MaxRow - 1.
            lblPanel2Top.Text = String.Format(My.Resources.GRP_ListOfGroupsOfArticles, MaxRow - 1)
            AdaptDisplayReference()
            FillArticleSheet(False)
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try

    End Sub

    Private Sub RemoveToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        DeleteGroup()
    End Sub

    ''' <summary>
    ''' Creates a new group and returns its RowID
    ''' </summary>
    ''' <returns>RowID of newly created group, else -1 the case an exception occurred</returns>
    ''' <remarks></remarks>
    Private Function CreateNewGroup() As Int64
        'op Sheet 2 een groep toevoegen zonder veldeninhoud
        'hierin geen uitvragen veldeninhoud
        'ook geen ingebedde documenten voorzien

        'ook geen documenten aan hangen in de database

        Dim Reference As String = ""
        ' -1 is the failure value and is also the marker the Catch block uses to tell whether a
        ' group was already written to the database.
        CreateNewGroup = -1
        Dim n As Integer
        ' Up to 100 references are tried. Attempt 0 uses the plain name and attempts 1 to 99 use
        ' the numbered name. An exception before the group exists moves on to the next name. Once
        ' the group exists, a later exception removes it again and ends the loop.
        For n = 0 To 99
            Try
                UnprotectWorkbooks()
                If n = 0 Then
                    Reference = My.Resources.GRP_NewGroup
                Else
                    Reference = String.Format(My.Resources.GRP_NewGroupNr, n)
                End If
                ' On success the new RowID becomes the return value immediately, so a failure in
                ' any later step can roll this group back.
                CreateNewGroup = GroupDB.CreateGroup(Reference, _dbInfo.DefaultDescription, _dbInfo.DefaultFamily, _dbInfo.DefaultManufacturer, _dbInfo.DefaultUserDefinedField, False) 'this will throw a QDAPIException is reference is not unique
                'create the default empty wbook for the group
                Dim DefaultWbImageZip As Byte() = clGroupSupport.CreateDefaultWbook(Nothing, 0, False, False, False)
                ' The new group's default workbook image is compressed and then stored through
                ' WriteGroupInfo, which finds the record by the "RowID" key.
                Dim NewCompressedData As Byte() = myAPI.CompressByteArray(DefaultWbImageZip, "MyName")
                Dim fields As New Dictionary(Of String, Object)
                fields.Add("RowID", CreateNewGroup)
                fields.Add("SetImage", NewCompressedData)
                GroupDB.WriteGroupInfo(fields)

                'data can be added to either the group (equipDetailed) or the group sets (equip)
                AddRowAtEndOfSheetAndFill(Reference, _dbInfo.DefaultDescription, _dbInfo.DefaultFamily, _dbInfo.DefaultManufacturer, _dbInfo.DefaultUserDefinedField, CreateNewGroup)

                ' Stops trying more names once the database record and the sheet row both exist.
                Exit For
            Catch ex As Exception
                ' When CreateGroup itself threw, for example because the name was already taken,
                ' the value is still -1 and the loop moves on to the next name. For example, if
                ' the plain name and number 1 are both taken, attempt n = 2 succeeds.
                If CreateNewGroup <> -1 Then
                    Try
                        GroupDB.DeleteGroup(CreateNewGroup)
                    Catch
                    End Try
                    CreateNewGroup = -1
                    MelneRia.Utility.MyError(ex, True)
                    Exit For
                End If
            Finally
                ProtectWorkBooks()
            End Try
        Next
        ' n only reaches 100 when the loop ran through all its attempts without Exit For. An error
        ' after the group was created leaves through Exit For with n at most 99, so this message
        ' does not appear in that case.
        If n > 99 Then
            MsgBox(My.Resources.GRP_Msg_CannotCreateMoreThan100, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
        End If


    End Function

    ''' <summary>
    ''' Appends a row after the current last row and fills only the columns listed in
    ''' VarInfoOnPosition, by field ID. Columns with other IDs stay empty, and KeepDepths starts as
    ''' "N".
    ''' </summary>
    Private Sub AddRowAtEndOfSheetAndFill(Reference As String, Description As String, Family As String, Manufacturer As String, UserDefinedField As String, RowID As Int64)
        ' Incremented first so the new row's index is the new MaxRow.
        MaxRow += 1
        For Each col As Integer In VarInfoOnPosition.Keys
            Select Case VarInfoOnPosition(col)
                Case "Reference"
                    GroupValues.SetText(MaxRow, col, Reference)
                Case "Description"
                    GroupValues.SetText(MaxRow, col, Description)
                Case "Family"
                    GroupValues.SetText(MaxRow, col, Family)
                Case "Manufacturer"
                    GroupValues.SetText(MaxRow, col, Manufacturer)
                Case "UserDefinedField"
                    GroupValues.SetText(MaxRow, col, UserDefinedField)
                Case "RowID"
                    GroupValues.SetNumber(MaxRow, col, RowID)
                Case "KeepDepths"
                    GroupValues.SetText(MaxRow, col, "N")
            End Select
        Next
        ' The cursor moves to the new row's description cell only when the consistency check does
        ' not return NOK.
        If CheckConsistencyOfGroup(True, True, True) <> ConsistencyResult.NOK Then
            wbView1.RangeSelection = GroupSheet.Cells(MaxRow, ColDescription)
        End If
        lblPanel2Top.Text = String.Format(My.Resources.GRP_ListOfGroupsOfArticles, MaxRow - 1)
        AdaptDisplayReference()
    End Sub

    ''' <summary>
    ''' A left click on a single header cell in row 1 sorts the groups by that column's field. The
    ''' Quantity column is excluded, and columns missing from VarInfoOnPosition are ignored.
    ''' </summary>
    Private Sub wbView1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles wbView1.MouseDown
        If EmbeddedMode Then Exit Sub
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub
        Dim PosInClient As Point = wbView1.PointToClient(Cursor.Position)
        Dim CurrentRange As IRange = wbView1.LocationToRange(PosInClient)
        If CurrentRange Is Nothing Then Exit Sub
        If CurrentRange.CellCount = 1 AndAlso CurrentRange.Row = 1 AndAlso VarInfoOnPosition.ContainsKey(CurrentRange.Column) Then
            Dim ColumnID As String = VarInfoOnPosition(CurrentRange.Column)
            If ColumnID <> "Quantity" Then
                SortColumnID = VarInfoOnPosition(CurrentRange.Column)
                ' The chosen column is also saved as the normal sort column, next to the current
                ' one.
                NormalSortColumnID = SortColumnID
                SortGroups()
            End If
        End If

    End Sub

    Private Sub wbView1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles wbView1.MouseUp
        If EmbeddedMode Then Exit Sub
        ' Stopping Timer2 and clearing ClickedRange cancel any delayed single-row selection that
        ' is still pending.
        Timer2.Stop()
        ClickedRange = Nothing
        ' A right click outside Links mode toggles the group on the active row, but only when
        ' exactly one row is selected.
        If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso CurrentViewMode <> ViewMode.Links Then
            'Select the group if its rights to be selected
            If wbView1.RangeSelection.RowCount = 1 Then
                SelectOrUnselectGroup(wbView1.ActiveCell.Row, False)
            End If
        End If
    End Sub
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        SelectRowAndStopTimer()
    End Sub
    ''' <summary>
    ''' Runs once per timer start because it stops the timer first. It only ever selects, because a
    ''' row whose Quantity is already filled is left alone.
    ''' </summary>
    Private Sub SelectRowAndStopTimer()
        Timer2.Stop()
        If ClickedRange Is Nothing Then Exit Sub
        If GroupValues(ClickedRange.Row, ColQuantity) Is Nothing OrElse GroupValues(ClickedRange.Row, ColQuantity).Text = "" Then
            SelectOrUnselectGroup(ClickedRange.Row, False)
            wbView1.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Outside Links mode a double click toggles the group's selection. In Links mode, a single
    ''' data cell in an embedded document or workbook column opens an editor: it creates a new one
    ''' when the cell text is empty and edits the existing one otherwise.
    ''' </summary>
    Private Sub wbView1_MyDoubleClick(sender As MelneRia.MyWorkbookView, e As MelneRia.MyWorkbookView.myEventParams) Handles wbView1.MyDoubleClick
        If EmbeddedMode Then Exit Sub
        If CurrentViewMode <> ViewMode.Links Then
            SelectOrUnselectGroup(wbView1.ActiveCell.Row, False)
            Exit Sub
        End If

        If wbView1.RangeSelection.CellCount <> 1 Then
            Exit Sub
        End If
        Dim col As Integer = wbView1.ActiveCell.Column
        If VarInfoOnPosition.ContainsKey(col) And wbView1.ActiveCell.Row > 1 Then
            If VarInfoOnPosition(col) = "EmbeddedWord" Then
                If wbView1.ActiveCell.Text = "" Then
                    CreateInRowDocument()
                Else
                    EditInrowDocument()
                End If
            ElseIf VarInfoOnPosition(col) = "EmbeddedExcel" Then
                If wbView1.ActiveCell.Text = "" Then
                    CreateInRowWorkbook()
                Else
                    EditInRowWorkbook("")
                End If
            Else
                'just no action
            End If
        End If
    End Sub

    ''' <summary>
    ''' This function selects or unselects a clicked group: selected means that the cursor moves to the row and shows and calculates its correspondig sheets.
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="SelectOnly">True means that no unselection will happen</param>
    ''' <returns>True if newly selected, false if newly unselected</returns>
    ''' <remarks></remarks>
    Private Function SelectOrUnselectGroup(row As Integer, SelectOnly As Boolean) As Boolean
        ' A row outside 2 to MaxRow, or a select-only call on a row that is already selected,
        ' returns the default value False without changing anything.
        Try
            UnprotectWorkbooks()
            If Not (row < 2 Or row > MaxRow) Then
                If GroupValues(row, ColQuantity) IsNot Nothing AndAlso GroupValues(row, ColQuantity).Text <> "" Then
                    If SelectOnly Then Exit Function
                    ' Unselecting clears Quantity, makes the row transparent again, restores the
                    ' sort column's light yellow and removes the group from GroupImage.Articles.
                    GroupValues.SetText(row, ColQuantity, "")
                    GroupSheet.Cells(row, ColQuantity, row, Maxcol).Interior.Color = SpreadsheetGear.Colors.Transparent
                    GroupSheet.Cells(row, SortColumn).Interior.Color = SpreadsheetGear.Colors.LightYellow
                    GroupListRemove(row)
                    AdaptQuantityLabel(row)
                    Return False
                Else
                    ' Selecting sets Quantity to "1", greys the row from Quantity to Maxcol, and
                    ' gives the sort column cell a mix of yellow and grey. For example, selecting
                    ' row 4 calls GroupListAdd(4, 1).
                    GroupValues.SetText(row, ColQuantity, "1")
                    GroupSheet.Cells(row, ColQuantity, row, Maxcol).Interior.Color = SpreadsheetGear.Colors.LightGray
                    GroupSheet.Cells(row, SortColumn).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(clColorMixer.MixColors(System.Drawing.Color.LightYellow, System.Drawing.Color.LightGray))
                    GroupListAdd(row, 1)
                    AdaptQuantityLabel(row)
                    Return True
                End If
            End If
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try
    End Function
    Private Sub AdaptQuantityLabel(row As Integer)

    End Sub

    ''' <summary>
    ''' Adds a group to GroupImage.Articles, or only updates its quantity when that RowID is already
    ''' listed, so no group appears twice. Both paths save through StoreInputFields.
    ''' </summary>
    Private Sub GroupListAdd(row As Integer, quantity As Double)
        Dim GroupInfo As ArticlesImage.ArticlesImg
        For n = 0 To GroupImage.Articles.Count - 1
            If GroupImage.Articles(n).RowID = GroupValues(row, ColRowID).Number Then
                GroupImage.Articles(n).Quantity = quantity
                StoreInputFields()
                Exit Sub
            End If
        Next
        GroupInfo = New ArticlesImage.ArticlesImg

        GroupInfo.Description = GroupSheet.Cells(row, ColDescription).Text
        GroupInfo.Reference = GroupSheet.Cells(row, ColReference).Text
        GroupInfo.Manufacturer = GroupSheet.Cells(row, ColManufacturer).Text
        GroupInfo.UserDefinedField = GroupSheet.Cells(row, ColUserField).Text
        GroupInfo.Family = GroupSheet.Cells(row, ColFamily).Text
        GroupInfo.Quantity = quantity
        ' RowID is taken from the cell text and converted implicitly to the field's type. The new
        ' entry also records the current database's path and file name.
        GroupInfo.RowID = GroupSheet.Cells(row, ColRowID).Text
        GroupInfo.Path = CurrentDbase.path
        GroupInfo.DatabaseName = CurrentDbase.filename
        GroupImage.Articles.Add(GroupInfo)
        StoreInputFields()
    End Sub

    ''' <summary>
    ''' Removes the first entry whose RowID matches the row.
    ''' </summary>
    Private Sub GroupListRemove(row As Integer)
        For n = 0 To GroupImage.Articles.Count - 1
            If GroupImage.Articles(n).RowID = GroupValues(row, ColRowID).Number Then
                ' Exit Sub matters here: after RemoveAt the list is shorter, but the For bound was
                ' computed at the start, so continuing could index past the end.
                GroupImage.Articles.RemoveAt(n)
                Exit Sub
            End If
        Next
    End Sub


    ''' <summary>
    ''' Clears every selection once a drag-drop out of the view has finished.
    ''' </summary>
    Private Sub wbView1_MyDragDropCompleted(sender As MelneRia.MyWorkbookView, e As System.Windows.Forms.DragDropEffects) Handles wbView1.MyDragDropCompleted
        CancelSelection()
    End Sub
    'Deselect all groups in the tree and in the sheet
    Private Sub CancelSelection()
        ' Clears the article list before touching the sheet, so the list is empty even if the
        ' sheet update fails.
        GroupImage.Articles.Clear()
        Try
            UnprotectWorkbooks()
            ' Resets the Quantity cells and colours of all data rows 2 to MaxRow in one range
            ' operation each.
            GroupSheet.Cells(2, ColQuantity, MaxRow, ColQuantity).Value = ""


            GroupSheet.Cells(2, ColQuantity, MaxRow, Maxcol).Interior.Color = SpreadsheetGear.Colors.Transparent
            GroupSheet.Cells(2, SortColumn, MaxRow, SortColumn).Interior.Color = SpreadsheetGear.Colors.LightYellow

            lblQuantity.Visible = False
            CancelSelectionInTree(treeView.Nodes)
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try

    End Sub

    ''' <summary>
    ''' Walks the whole tree depth-first and makes every node's background transparent.
    ''' </summary>
    Private Sub CancelSelectionInTree(Nodes As TreeNodeCollection)
        For Each node As TreeNode In Nodes
            node.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(SpreadsheetGear.Colors.Transparent)
            CancelSelectionInTree(node.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Unless ReferenceRecognitionFlag is set, a write that touches any of the five reference
    ''' fields is completed with the other four, taken from the row's current cell text. For
    ''' example, RowID plus Family gains Description, Manufacturer, UserDefinedField and Reference.
    ''' RowID plus a non-reference field is left unchanged.
    ''' </summary>
    Friend Sub AddAll5ReferenceFieldsIfNeeded(fields As Dictionary(Of String, Object), row As Integer)
        If GroupDB.ReferenceRecognitionFlag Then Return
        If Not fields.ContainsKey("Description") AndAlso
                        Not fields.ContainsKey("Manufacturer") AndAlso
                        Not fields.ContainsKey("Family") AndAlso
                        Not fields.ContainsKey("UserDefinedField") AndAlso
                        Not fields.ContainsKey("Reference") Then
            Return
        End If
        If Not fields.ContainsKey("Description") Then fields.Add("Description", GroupSheet.Cells(row, ColDescription).Text)
        If Not fields.ContainsKey("Manufacturer") Then fields.Add("Manufacturer", GroupSheet.Cells(row, ColManufacturer).Text)
        If Not fields.ContainsKey("Family") Then fields.Add("Family", GroupSheet.Cells(row, ColFamily).Text)
        If Not fields.ContainsKey("UserDefinedField") Then fields.Add("UserDefinedField", GroupSheet.Cells(row, ColUserField).Text)
        If Not fields.ContainsKey("Reference") Then fields.Add("Reference", GroupSheet.Cells(row, ColReference).Text)
    End Sub
    ''' <summary>
    ''' Validates a cell edit and writes it to the database, returning True to accept it and False
    ''' to reject it. entry is ByRef because date edits are rewritten for the caller.
    ''' </summary>
    Friend Function EndEdit(row As Integer, col As Integer, ByRef entry As String) As Boolean
        ' Rows without a numeric RowID have no database record, so the edit is accepted without
        ' any write.
        If GroupValues(row, ColRowID) Is Nothing OrElse Not IsNumeric(GroupValues(row, ColRowID).Number) Then Return True
        Dim RowID As Int64 = GroupValues(row, ColRowID).Number

        ' Quantity is only a selection marker and is never written to the database.
        If col = ColQuantity Then
            AdaptQuantity(entry)
            Return True
        End If
            Dim Names As New Dictionary(Of String, Object)
            Names.Add("RowID", RowID)
            Dim VarName As String = VarInfoOnPosition(col)
            Dim Info As ColumnDefiner = VarCols(VarName)
        ' KeepDepths is stored as 1 for "Y" and 0 for anything else. It also shows or hides column
        ' 8 of the article sheet.
        If VarName = "KeepDepths" Then
            Names.Add("KeepDepths", If(entry = "Y", 1, 0))
            If Not ArticleSheet Is Nothing Then
                UnprotectWorkbooks()
                ArticleSheet.Cells(0, 8).EntireColumn.Hidden = If(entry = "Y", False, True)
                ProtectWorkBooks()
            End If
        Else
            Select Case Info.FieldFormat
                Case FieldFormat.txt
                    Names.Add(VarName, entry)
                ' CInt rounds fractional input, so "2.5" is stored as 2 under banker's rounding.
                Case FieldFormat.Natural
                    If IsNumeric(entry) Then
                        Names.Add(VarName, CInt(entry))
                    Else
                        MsgBox("Only Numeric fields allowed here", MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Return False
                    End If
                Case FieldFormat.Numeric
                    If IsNumeric(entry) Then
                        Names.Add(VarName, CDbl(entry))
                    Else
                        MsgBox("Only Numeric fields allowed here", MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Return False
                    End If
                ' An empty entry clears the field. A non-empty entry adds no value here, so the
                ' write carries only RowID and any reference fields.
                Case FieldFormat.multilog
                    If entry = "" Then Names.Add(VarName, Nothing)
                Case FieldFormat.DateTime
                    Try
                        Names.Add(VarName, CDate(entry))
                        ' The caller's entry becomes the date's OLE Automation number as text, and
                        ' that value is what goes into the cell.
                        entry = CDate(Names(VarName)).ToOADate.ToString
                    Catch ex As Exception
                        MsgBox(My.Resources.EnteredValueIsNotValidDate, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Return False
                    End Try
            End Select
        End If
        Try
            AddAll5ReferenceFieldsIfNeeded(Names, row)
            GroupDB.WriteGroupInfo(Names)
            ' The cell is updated only after the database write succeeds, so a rejected write
            ' leaves the old value on screen.
            GroupSheet.Cells(row, col).Value = entry
        Catch qdex As QDAPIException
            ' Each recognised error number picks its own warning; 30114 shows the exception's own
            ' message, and any other number gets the generic write-problem text.
            If qdex.ContainsErrorNumber(30182) Then
                MsgBox(My.Resources.SetWithThisReferenceAlreadyExists, MsgBoxStyle.Exclamation, My.Resources.General_Warning)

            ElseIf qdex.ContainsErrorNumber(30183) Then
                MsgBox(My.Resources.SetWithTheseReferenceFieldsAlreadyExists, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            ElseIf qdex.ContainsErrorNumber(30181) Then
                MsgBox(My.Resources.EditedSetDoesNotLongerExist, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            ElseIf qdex.ContainsErrorNumber(30193) Then
                MsgBox(My.Resources.ReferenceShouldNotBeEmpty, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            ElseIf qdex.ContainsErrorNumber(30114) Then
                MsgBox(qdex.Message, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Else
                MsgBox(My.Resources.ProblemWritingChanges, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            End If
            Return False
        Catch ex As Exception 'Was not enough rights
            MsgBox(My.Resources.ProblemWritingChanges, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Works on the active cell's row, not on a row passed in. A non-numeric entry changes nothing.
    ''' Zero unselects the row, and any other number, negatives included, selects it with that
    ''' quantity. For example, "3" greys the row and stores quantity 3.
    ''' </summary>
    Private Sub AdaptQuantity(entry As String)
        Try
            ' BeginUpdate suppresses repainting during the colour changes, and the Finally block
            ' always re-protects and calls EndUpdate, even if an error occurs.
            wbView1.BeginUpdate()
            UnprotectWorkbooks()
            Dim row As Integer = wbView1.ActiveCell.Row
            'If articles/sets is not embedded keep the color and populate the group item box
            If IsNumeric(entry) Then
                If CDbl(entry) = 0 Then
                    GroupValues.SetText(row, ColQuantity, "")
                    GroupSheet.Cells(row, ColQuantity, row, Maxcol).Interior.Color = SpreadsheetGear.Colors.Transparent
                    GroupSheet.Cells(row, SortColumn, row, SortColumn).Interior.Color = SpreadsheetGear.Colors.LightYellow
                    AdaptQuantityLabel(row)
                    GroupListRemove(row)
                Else
                    GroupValues.SetText(row, ColQuantity, entry)
                    GroupSheet.Cells(row, ColQuantity, row, Maxcol).Interior.Color = SpreadsheetGear.Colors.LightGray
                    GroupSheet.Cells(row, SortColumn).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(clColorMixer.MixColors(System.Drawing.Color.LightYellow, System.Drawing.Color.LightGray))
                    AdaptQuantityLabel(row)
                    GroupListAdd(row, entry)
                End If
            End If
        Finally
            ProtectWorkBooks()
            wbView1.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Recalculates wbView2 and applies the show/hide rules to every sheet, then fits the view.
    ''' Links mode skips all of this.
    ''' </summary>
    Private Sub ShowAndHide()
        ' The earlier flag value is restored rather than set to False, so a caller that had
        ' already set OwnChangesBusy keeps it set after this call.
        Dim tmpOwnChangesBusy As Boolean = OwnChangesBusy
        Try
            OwnChangesBusy = True

            If CurrentViewMode = ViewMode.Links Then Exit Sub
            wbView2.ActiveWorkbookSet.Calculate()
            For Each sheet As IWorksheet In wbView2.ActiveWorkbook.Worksheets
                QDAPI.Common.ShowHideRowsAndColumns(sheet, "", True, False, False, "A1", False)
            Next
            AdaptToVisibleArea()
        Finally
            OwnChangesBusy = tmpOwnChangesBusy
        End Try
    End Sub

    Private Sub wbView2_RangeChanged(sender As Object, e As RangeChangedEventArgs) Handles wbView2.RangeChanged
        ' Changes made while the shape explorer is busy, or by the form's own code, are not
        ' treated as user edits.
        If ShapeExplorerBusy Then Exit Sub
        If OwnChangesBusy Then Exit Sub ' Without this control we get called recursively when we change the total price from red to black.
        ChangesHaveBeenDone(e.Range)
    End Sub
    ''' <summary>
    ''' Marks the data as needing to be saved. Outside Links mode it also saves the input fields and
    ''' restarts Timer3 as a debounce, so the timer fires once after the last of a burst of changes.
    ''' </summary>
    Private Sub ChangesHaveBeenDone(range As IRange)
        MustBeStored = True
        If CurrentViewMode <> ViewMode.Links Then
            StoreInputFields()
            If Timer3.Enabled Then
                ' Stopping before Start resets the countdown, so each new change pushes the tick
                ' back.
                Timer3.Stop()
            End If
            If range IsNot Nothing AndAlso ListOfSpinnerAndScrollControls.Contains(range) Then
                ' Spinner and scroll controls get 600 ms instead of 100 ms. For example, clicks
                ' 300 ms apart keep delaying the tick until 600 ms after the last click.
                Timer3.Interval = 600
            Else
                Timer3.Interval = 100
            End If
            Timer3.Start()
        End If
    End Sub
End Class
