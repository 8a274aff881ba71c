' Dialog that copies chosen field values from one estimate row to every other article row in the
' same progress statement that matches it on the selected criteria. The constructor builds a
' sorted list of editable columns and restores two comma-separated settings kept on the owning
' estimate form: UpdateFieldsCtrlK holds the column ids the user left unchecked, and
' MatchingFieldsCtrlK holds the matching criteria. On update, the source row's values are read
' through GetRowInfo and the blob and Gantt helpers, the matching rows are found by SQL on a view
' built for this dialog, and each of them is written inside one undo transaction. The match
' checkboxes, the all-criteria checkbox and dimframe keep each other in step, so at least one
' criterion stays checked.
Imports QDAPI
Imports System.Data.SQLite
Imports clResources = My.Resources.Resources
Namespace Quick_Devis.NET
Partial Public Class frmCtrlK
    Inherits MelneRia.WebForm
    Private estimate As QDAPI.Estimate
    ''' <summary>
    ''' Column definitions of the current view, keyed by ColumnId; btnUpdate looks columns up here
    ''' through the ids stored in ColNames.
    ''' </summary>
    Private varcols As Dictionary(Of String, QDAPI.ColumnDefiner)
    ''' <summary>
    ''' Maps each shown column name to its ColumnId. Being a SortedList, it makes the update list
    ''' appear in alphabetical order of shown name.
    ''' </summary>
    Private ColNames As New SortedList(Of String, String)
    Private txtbox As TextBox
    ''' <summary>
    ''' Whether the dialog is currently in its tall layout; dimframe compares against it so the
    ''' resize runs only on a real change.
    ''' </summary>
    Private frmlarge As Boolean
    Private PositionInfo As MelneRia.clUndoBase2.PositionInfo
    Private TaskIndex As String
    Private LineNumber As Integer
    ''' <summary>
    ''' Name of the column used as the description in both SQL queries and in the view's column set.
    ''' </summary>
    Private DescriptionField As String
    Friend Sub New(ByVal frmEstimate As frmEstimate, ByVal PositionInfo As MelneRia.clUndoBase2.PositionInfo, ByVal TaskIndex As String, ByVal LineNumber As Integer, ByVal DescriptionField As String)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.frmEstimate = frmEstimate
        estimate = frmEstimate.MatchingEstimate
        ' The undo handler is shared with the estimate form, so the bulk write below lands on that
        ' form's undo stack.
        Me.clUndo = frmEstimate.clUndo
        Me.PositionInfo = PositionInfo
        Me.TaskIndex = TaskIndex
        Me.LineNumber = LineNumber
        Me.DescriptionField = DescriptionField
        CheckchkAllCriteria()

        Try
            ' Only columns returned here can appear in the list. The loop below drops internal,
            ' currency and non-editable columns.
            varcols = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.CurrentView, True, "")
            For Each t As QDAPI.ColumnDefiner In varcols.Values
                Select Case t.HardColumnName
                    ' These columns are never offered. The currency columns among them are still
                    ' written, because btnUpdate adds them alongside their price column.
                    Case "DatabasePath", "DatabaseSource", "ArticleDate", "AlterDate", "CurrencyOfForcedPrice", "CurrencyMT", _
                        "CurrencyOfForcedPriceMT", "CurrencyOfForcedPriceWF", "CurrencyPL", "InternalArticleName", _
                        "ReferenceToInternalArticle", "SetDepth", "FullNameMT", "FullNameWF", "KindAndNameMT", _
                        "NameAndKindMT", "KindAndNameWF", "NameAndKindWF", "QuantityInMinutes", "CoefficientMTPct", _
                        "CoefficientWFPct"
                        Continue For
                End Select
                Select Case t.HardColumnName
                    Case "EmbeddedExcel", "EmbeddedWord"
                        ' Embedded Excel and Word columns are judged by the user profile's
                        ' editable flag for column kind "M" rather than by AllowEntry.
                        If Not estimate.UserProfile.GetColumnProfile("M", t.ColumnId, "", "").Editable Then Continue For
                    Case Else
                        If t.AllowEntry = ColumnDefiner.AllowedEntry.NotEditable Then
                            Continue For
                        End If
                End Select
                If t.FieldFormat = Ixdaza.CommonApi.FieldFormat.SelectionList And t.FromWhichTable = QDAPI.FromWhichTableEnum.CompoundTable Then
                    Continue For
                End If
                ' When two columns share a shown name, only the first one met in varcols gets a
                ' list entry.
                If Not ColNames.ContainsKey(t.ShownName("")) Then
                    Dim colname As String
                    Select Case t.HardColumnName
                        Case "ForcedSellingPricePerUnit", "ForcedSellingPricePerUnitMT", "ForcedSellingPricePerUnitWF", "CostPerUnitMT"
                            ' The price columns carry their currency along when updated, and the
                            ' suffix on the shown name signals this.
                            colname = t.ShownName("") & clResources.PlusCurrency
                            ColNames.Add(colname, t.ColumnId)
                        Case Else
                            ColNames.Add(t.ShownName(""), t.ColumnId)
                    End Select
                End If
            Next t

            Dim ArrUpdateFields() As String
            ArrUpdateFields = frmEstimate.UpdateFieldsCtrlK.Split(",")

            For Each colname As String In ColNames.Keys
                Dim colId As Object
                colId = ColNames.Item(colname)
                Dim ischecked As Boolean
                ' With no saved setting, every column starts checked except Quantity and
                ' QuantityPerUnit.
                If frmEstimate.UpdateFieldsCtrlK = "" Then
                    Select Case colId
                        Case "Quantity", "QuantityPerUnit"
                            lstUpdate.Items.Add(colname, False)
                        Case Else
                            lstUpdate.Items.Add(colname, True)
                    End Select
                Else
                    ' The saved list names excluded columns, so a listed id starts unchecked. For
                    ' example, "Quantity,Family" leaves those two unchecked and all others
                    ' checked.
                    ischecked = ArrUpdateFields.Contains(CStr(colId))
                    lstUpdate.Items.Add(colname, Not ischecked)
                End If
            Next


            Dim ArrMatchFields() As String
            ArrMatchFields = frmEstimate.MatchingFieldsCtrlK.Split(",")
            ' With no saved criteria, all five match checkboxes start checked. Otherwise only the
            ' names found in the saved list are checked, and unknown names are ignored.
            If frmEstimate.MatchingFieldsCtrlK = "" Then
                chkMReference.Checked = True
                chkMDescription.Checked = True
                chkMManufacturer.Checked = True
                chkMUserField.Checked = True
                chkMFamily.Checked = True
            Else
                For Each MatchField As String In ArrMatchFields
                    Select Case MatchField
                        Case "Reference"
                            chkMReference.Checked = True
                        Case "Description"
                            chkMDescription.Checked = True
                        Case "Manufacturer"
                            chkMManufacturer.Checked = True
                        Case "UserDefinedField"
                            chkMUserField.Checked = True
                        Case "Family"
                            chkMFamily.Checked = True
                    End Select
                Next
            End If


        Catch ex As Exception
            ' Any failure while loading columns or settings is reported, and construction carries
            ' on with whatever was filled so far.
            MyError(ex, True)
        End Try
        ' Registers the info buttons with their hover labels and the all-criteria checkbox with
        ' collections held by the base form.
        HooverButtons.Add(btnInfo1, lblText1)
        HooverButtons.Add(btnInfo2, lblText2)
        CallBackControls.Add(ChkAllCriteriaSame)

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        If chkMReference.Checked = False Then
            ' Matching without Reference needs explicit confirmation. The default button is No, so
            ' pressing Enter cancels.
            If MsgBox(clResources.ReferenceWasExcluded & vbNewLine & vbNewLine & clResources.ProceedWithoutReference, vbYesNo + vbExclamation + vbDefaultButton2, clResources.ReferenceFieldMissing, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                Exit Sub
            End If
        End If
        Dim boMultipleUpdate As Boolean = True
        Try
            If lstUpdate.CheckedIndices.Count = 0 Then
                MsgBox(clResources.UpdateRows_MsgAtLeastOneUpdateField, MsgBoxStyle.Exclamation, clResources.General_Warning, Nothing)
                Exit Sub
            End If
            ' Keys are column ids and values are filled from the source row later. Embedded Excel,
            ' embedded Word and Gantt data go into their own dictionaries, so each is written by a
            ' separate WriteRowInfo call.
            Dim dicFieldsToUpdate As New Dictionary(Of String, Object)
            Dim dicBlobFieldsToUpdate As New Dictionary(Of String, Object)
            Dim dicBlobFieldsToUpdateWord As New Dictionary(Of String, Object)
            Dim dicDateFieldsToUpdate As New Dictionary(Of String, Object)
            Dim ArrUpdateFields As List(Of String) = Me.frmEstimate.UpdateFieldsCtrlK.Split(",").ToList
            Dim AreFieldsToUpdateChanged As Boolean = False
            Dim PrevDeletedCols As New List(Of String)
            ' Saved excluded ids that no longer exist among the current columns are dropped, and
            ' the setting is marked for rewriting.
            For Each UpdCol As String In ArrUpdateFields
                If varcols.ContainsKey(UpdCol) = False Then PrevDeletedCols.Add(UpdCol)
            Next
            For Each deletedCol As String In PrevDeletedCols
                AreFieldsToUpdateChanged = True
                ArrUpdateFields.Remove(deletedCol)
            Next
            For Each UpdCol As String In lstUpdate.Items
                ' The list items are the shown names, so ColNames turns each one back into a
                ' ColumnId before the definition is looked up.
                Dim ColumnDef As QDAPI.ColumnDefiner = varcols(ColNames(UpdCol))
                If lstUpdate.CheckedItems.Contains(UpdCol) Then
                    If ColNames(UpdCol) = "EmbeddedExcel" And boMultipleUpdate Then
                        dicBlobFieldsToUpdate.Add(ColNames(UpdCol), Nothing)
                    ElseIf ColNames(UpdCol) = "EmbeddedWord" And boMultipleUpdate Then
                        dicBlobFieldsToUpdateWord.Add(ColNames(UpdCol), Nothing)
                    ElseIf ColNames(UpdCol) = "TaskInGantt" And boMultipleUpdate Then
                        dicDateFieldsToUpdate.Add(ColNames(UpdCol), Nothing)

                    Else
                        dicFieldsToUpdate.Add(ColNames(UpdCol), Nothing)
                    End If
                    ' Price columns pull in their matching currency column. For MT and WF the
                    ' currency column name is built as SetOfFields plus a suffix.
                    Select Case ColumnDef.HardColumnName
                        Case "ForcedSellingPricePerUnit"
                            dicFieldsToUpdate.Add("CurrencyOfForcedPrice", Nothing)
                        Case "ForcedSellingPricePerUnitMT"
                            dicFieldsToUpdate.Add(ColumnDef.SetOfFields & "_CurrencyOfForcedPrice", Nothing)

                        Case "ForcedSellingPricePerUnitWF"
                            dicFieldsToUpdate.Add(ColumnDef.SetOfFields & "_CurrencyOfForcedPrice", Nothing)

                        Case "CostPerUnitMT"
                            dicFieldsToUpdate.Add(ColumnDef.SetOfFields & "_Currency", Nothing)


                    End Select
                    ' A checked column must not stay in the saved exclusion list, and an unchecked
                    ' one must be added to it. Either change forces the setting to be saved.
                    If ArrUpdateFields.Contains(ColumnDef.ColumnId) Then
                        AreFieldsToUpdateChanged = True
                        ArrUpdateFields.Remove(ColumnDef.ColumnId)
                    End If

                Else
                    'zet terug als dat nodig
                    If Not ArrUpdateFields.Contains(ColumnDef.ColumnId) Then
                        AreFieldsToUpdateChanged = True
                        ArrUpdateFields.Add(ColumnDef.ColumnId)
                    End If
                End If

            Next
            ' Updating Reference also updates IMPORTED_REFERENCE, but only when the view has that
            ' column.
            If dicFieldsToUpdate.ContainsKey("Reference") Then
                If varcols.ContainsKey(("IMPORTED_REFERENCE")) Then dicFieldsToUpdate.Add("IMPORTED_REFERENCE", Nothing)
            End If

            ' The exclusion list is stored as comma-joined ids. An empty result is saved as
            ' "#dummy#" so that the next opening does not fall back to the first-use defaults.
            If AreFieldsToUpdateChanged Or frmEstimate.UpdateFieldsCtrlK = "" Then
                Dim tU As String = ""
                For Each colid As String In ArrUpdateFields
                    tU &= colid & ","
                Next
                tU = tU.TrimEnd(",")
                If tU = "" Then tU = "#dummy#"

                estimate.SetInformation("UpdateFieldsCtrlK", 0, tU, True, True)
                frmEstimate.UpdateFieldsCtrlK = tU
            End If
            ' Column set for the temporary view queried below. Both SQL statements read these
            ' columns.
            Dim Cols As New Dictionary(Of String, Integer)
            Cols.Add(DescriptionField, 0)
            Cols.Add("Manufacturer", 0)
            Cols.Add("Family", 0)
            Cols.Add("UserDefinedField", 0)
            Cols.Add("Reference", 0)
            Cols.Add("TaskIndex", 0)
            Cols.Add("LineNumber", 0)
            Cols.Add("RowID", 0)
            Cols.Add("ReferenceToInternalArticle", 0)
            Dim articleviews As List(Of Estimate.ViewInfo) = estimate.CreateMinutesView(Estimate.ViewType.ArticlesAndExternalsList, Cols, "CtrlKView", Estimate.KindAndNames.NameAndKind, 60, False, Nothing, Nothing, Nothing, False, "", "", False, False, "", False)
            Dim tempQuery As String = ""
            ' Reads the match values of the source row. The task index has its single quotes
            ' doubled for SQL, and the other values are numbers inserted directly.
            Dim tQuery = "Select " & DescriptionField & ", Manufacturer, Family, UserDefinedField, Reference From " _
                         & articleviews.Item(0).ViewName _
                         & " Where ProgressStatementItBelongs = " & estimate.ProgressStatement _
                         & " AND TaskIndex = '" & TaskIndex.Replace("'", "''") _
                         & "' AND LineNumber = " & LineNumber
            Using localcmd As New SQLiteCommand(tQuery, estimate.EstimateConnection)
            Using localadapter As New SQLiteDataAdapter(localcmd)
            Dim TempTable As New DataTable
            localadapter.Fill(TempTable)
            ' Without exactly one source row there is nothing reliable to match against, so the
            ' handler leaves. The Using blocks still dispose the command and adapter, and the
            ' dialog stays open.
            If TempTable.Rows.Count <> 1 Then Return

            Dim tDescription As String = TempTable.Rows(0)(0)
            Dim tManufacturer As String = TempTable.Rows(0)(1)
            Dim tFamily As String = TempTable.Rows(0)(2)
            Dim tUserField As String = TempTable.Rows(0)(3)
            Dim tReference As String = TempTable.Rows(0)(4)
            ' Candidate rows in the same progress statement, restricted by
            ' ReferenceToInternalArticle. Each checked criterion adds an equality clause on the
            ' source row's value.
            tQuery = "Select RowID, TaskIndex, LineNumber From " & articleviews.Item(0).ViewName & " Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ReferenceToInternalArticle = ''"


            If chkMDescription.Checked Then
                ' tempQuery records the checked criteria in a fixed order. With everything checked
                ' it becomes "Description,Family,Manufacturer,Reference,UserDefinedField", and it
                ' is saved only when it differs from the stored value.
                tempQuery &= "Description,"
                tQuery &= " AND " & DescriptionField & " = '" & tDescription.Replace("'", "''") & "'"
            End If
            If chkMFamily.Checked Then
                tempQuery &= "Family,"
                tQuery &= " AND Family = '" & tFamily.Replace("'", "''") & "'"
            End If
            If chkMManufacturer.Checked Then
                tempQuery &= "Manufacturer,"
                tQuery &= " AND Manufacturer = '" & tManufacturer.Replace("'", "''") & "'"
            End If
            If chkMReference.Checked Then
                tempQuery &= "Reference,"
                tQuery &= " AND Reference = '" & tReference.Replace("'", "''") & "'"
            End If
            If chkMUserField.Checked Then
                tempQuery &= "UserDefinedField,"
                tQuery &= " AND UserDefinedField = '" & tUserField.Replace("'", "''") & "'"
            End If
            tempQuery = tempQuery.TrimEnd(",")

            If tempQuery <> frmEstimate.MatchingFieldsCtrlK Then
                estimate.SetInformation("MatchingFieldsCtrlK", 0, tempQuery, True, True)
                frmEstimate.MatchingFieldsCtrlK = tempQuery
            End If
            ' Fills dicFieldsToUpdate with the source row's values for its keys. Blob and Gantt
            ' values are then fetched separately into whichever dictionary holds the key.
            estimate.GetRowInfo(TaskIndex, LineNumber, QDAPI.Estimate.GetRowInfoMode.NothingExceptCommand, dicFieldsToUpdate, False, 0, True, True, Nothing, True)
            If dicFieldsToUpdate.ContainsKey("EmbeddedExcel") Then dicFieldsToUpdate("EmbeddedExcel") = estimate.GetRowInfoBlob(TaskIndex, LineNumber, "EmbeddedExcel", Nothing)
            If dicBlobFieldsToUpdate.ContainsKey("EmbeddedExcel") Then dicBlobFieldsToUpdate("EmbeddedExcel") = estimate.GetRowInfoBlob(TaskIndex, LineNumber, "EmbeddedExcel", Nothing)
            If dicFieldsToUpdate.ContainsKey("EmbeddedWord") Then dicFieldsToUpdate("EmbeddedWord") = estimate.GetRowInfoBlob(TaskIndex, LineNumber, "EmbeddedWord", Nothing)
            If dicBlobFieldsToUpdateWord.ContainsKey("EmbeddedWord") Then dicBlobFieldsToUpdateWord("EmbeddedWord") = estimate.GetRowInfoBlob(TaskIndex, LineNumber, "EmbeddedWord", Nothing)

            If dicFieldsToUpdate.ContainsKey("TaskInGantt") Then dicFieldsToUpdate("TaskInGantt") = estimate.GetRowInfoGantt(TaskIndex, LineNumber)
            If dicDateFieldsToUpdate.ContainsKey("TaskInGantt") Then dicDateFieldsToUpdate("TaskInGantt") = estimate.GetRowInfoGantt(TaskIndex, LineNumber)

            ' The adapter's select command is localcmd, so changing its text lets the same adapter
            ' run the match query.
            localcmd.CommandText = tQuery

            TempTable = New DataTable
            localadapter.Fill(TempTable)
            Dim tasks As New List(Of Estimate.TaskReference)

            For Each dRow As DataRow In TempTable.Rows
                Dim task As New Estimate.TaskReference
                task.RowIDInBase = dRow(0)
                task.Taskindex = dRow(1)
                task.Linenumber = dRow(2)

                ' The source row matches its own criteria and is left out, so the count shown
                ' afterwards covers only the other rows.
                If task.Taskindex = TaskIndex AndAlso task.Linenumber = LineNumber Then
                    'ignore
                Else
                    tasks.Add(task)
                End If
            Next
            If tasks.Count > 0 Then
                If boMultipleUpdate Then
                    ' Every row write belongs to one undo step, passed the position info the
                    ' dialog was given.
                    clUndo.BeginTransaction("Copy to whole estimate", PositionInfo, False)
                    Try
                        For Each task As Estimate.TaskReference In tasks
                            ' A failure on one row is swallowed so that the remaining rows are
                            ' still updated. Only a failure outside the per-row writes rolls the
                            ' whole transaction back.
                            Try
                                If dicFieldsToUpdate.Count > 0 Then clUndo.WriteRowInfo(dicFieldsToUpdate, task.Taskindex, task.Linenumber, True, False, False, False)
                                If dicBlobFieldsToUpdate.Count > 0 Then clUndo.WriteRowInfo(dicBlobFieldsToUpdate, task.Taskindex, task.Linenumber, True, False, False, False)
                                If dicBlobFieldsToUpdateWord.Count > 0 Then clUndo.WriteRowInfo(dicBlobFieldsToUpdateWord, task.Taskindex, task.Linenumber, True, False, False, False)
                                If dicDateFieldsToUpdate.Count > 0 Then clUndo.WriteRowInfo(dicDateFieldsToUpdate, task.Taskindex, task.Linenumber, True, False, False, False)


                            Catch ex As Exception
                                'ignore
                            End Try

                        Next
                        clUndo.CommitTransaction(Nothing)
                    Catch ex As Exception
                        MyError(ex, True)
                        clUndo.RollBackTransaction()
                        Exit Sub
                    End Try
                Else
                    estimate.WriteRowInfoMultiple(dicFieldsToUpdate, tasks.ToArray, True, False, False)
                    clUndo.InitUndoStack()
                End If

                ' OK tells the caller that rows were changed; with no matching rows the result is
                ' Cancel.
                DialogResult = Windows.Forms.DialogResult.OK
            Else
                DialogResult = Windows.Forms.DialogResult.Cancel
            End If

            ' The message picks its wording by count. For example, three matched rows use
            ' RowsAdapted formatted with 3.
            If tasks.Count = 0 Then
                MsgBox(clResources.NoRowAdapted, MsgBoxStyle.Information, clResources.General_Information, Nothing)

            ElseIf tasks.Count = 1 Then
                MsgBox(clResources.OneRowAdapted, MsgBoxStyle.Information, clResources.General_Information, Nothing)

            Else

                MsgBox(String.Format(clResources.RowsAdapted, tasks.Count), MsgBoxStyle.Information, clResources.General_Information, Nothing)
            End If
            End Using
            End Using
            Me.Close()
        Catch ex As Exception
            MyError(ex, True)
        End Try


    End Sub


    Private Sub chkMDescription_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMDescription.CheckedChanged
        If CheckCompareFields(sender) = False Then CheckchkAllCriteria()
    End Sub

    Private Sub chkMReference_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMReference.CheckedChanged
        If CheckCompareFields(sender) = False Then CheckchkAllCriteria()
    End Sub

    Private Sub chkMFamily_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMFamily.CheckedChanged
        If CheckCompareFields(sender) = False Then CheckchkAllCriteria()
    End Sub

    Private Sub chkMManufacturer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMManufacturer.CheckedChanged
        If CheckCompareFields(sender) = False Then CheckchkAllCriteria()
    End Sub

    Private Sub chkMUserField_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMUserField.CheckedChanged
        If CheckCompareFields(sender) = False Then CheckchkAllCriteria()
    End Sub
    ''' <summary>
    ''' Keeps at least one match criterion checked. Unchecking the last one shows a warning and
    ''' re-checks it, and then it returns True so the caller skips recomputing the all-criteria
    ''' state. The re-check fires CheckedChanged again, and that call returns False.
    ''' </summary>
    Private Function CheckCompareFields(ByVal sender As CheckBox) As Boolean
        If sender.Checked = False Then
            If chkMDescription.Checked Or chkMFamily.Checked Or chkMManufacturer.Checked Or chkMReference.Checked Or chkMUserField.Checked Then
                Return False
            Else
                MsgBox(clResources.UpdateRows_MsgAtLeastOneCompareField, MsgBoxStyle.Exclamation, clResources.General_Warning, Nothing)
                sender.Checked = True
                Return True
            End If
        Else
            Return False
        End If
    End Function

    Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox("" & clResources.FieldsHaveNoEffectForReferenceOnlyDatabases & clResources.RecommendedToLeaveAllCheckBoxesChecked & String.Format(clResources.WhenUncheckingBeSureThisIsWhatYouWant, vbNewLine), MsgBoxStyle.Information, clResources.MatchingFieldsInfo, Nothing)
    End Sub

    Private Sub ChkAllCriteriaSame_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkAllCriteriaSame.CheckStateChanged
        chkAllCheck()
    End Sub
    ''' <summary>
    ''' Checked collapses the form to the small layout. Unchecked and Indeterminate both show the
    ''' individual criteria panel.
    ''' </summary>
    Public Sub chkAllCheck()
        If (ChkAllCriteriaSame.CheckState = Windows.Forms.CheckState.Checked) Then
            dimframe(False)
        ElseIf (ChkAllCriteriaSame.CheckState = Windows.Forms.CheckState.Unchecked) Then
            dimframe(True)
        ElseIf (ChkAllCriteriaSame.CheckState = Windows.Forms.CheckState.Indeterminate) Then
            dimframe(True)
        End If
    End Sub

    ''' <summary>
    ''' Large shows Panel2 and btnInfo2 and grows the form by 100 pixels. The small layout hides
    ''' them and checks every criterion, because hidden criteria must all be on.
    ''' </summary>
    Private Sub dimframe(ByVal Large As Boolean)
        If frmlarge <> Large Then
            If Large Then
                Panel1.Height = 476
                Height = 553
                SetControlVisible(btnInfo2, True)
                SetControlVisible(Panel2, True)
            Else
                Panel1.Height = 376
                Height = 453
                SetControlVisible(btnInfo2, False)
                SetControlVisible(Panel2, False)
                checkAll()
            End If
            frmlarge = Large
        End If
    End Sub

    ''' <summary>
    ''' Derives the all-criteria box from the five individual boxes. Indeterminate means at least
    ''' one box is off, and only the Checked case also calls chkAllCheck to apply the layout.
    ''' </summary>
    Private Sub CheckchkAllCriteria()
        If chkMDescription.Checked AndAlso chkMFamily.Checked AndAlso chkMManufacturer.Checked AndAlso chkMReference.Checked AndAlso chkMUserField.Checked Then
            ChkAllCriteriaSame.CheckState = Windows.Forms.CheckState.Checked
            chkAllCheck()
        Else
            ChkAllCriteriaSame.CheckState = Windows.Forms.CheckState.Indeterminate
        End If
    End Sub

    Private Sub checkAll()
        ' Each assignment that changes a box raises its CheckedChanged handler, which recomputes
        ' the all-criteria state.
        chkMDescription.Checked = True
        chkMFamily.Checked = True
        chkMManufacturer.Checked = True
        chkMReference.Checked = True
        chkMUserField.Checked = True
    End Sub

    Private Sub btnInfo1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo1.MouseHover
        Dim myloc As New Point
        ' Places the hint label to the left of the button with a 3-pixel gap, 16 pixels lower. A
        ' button at X 300 with a label 120 wide puts the label at X 177.
        myloc.X = btnInfo1.Location.X - lblText1.Width - 3
        myloc.Y = btnInfo1.Location.Y + 16
        lblText1.Location = myloc
        lblText1.Visible = True
    End Sub

    Private Sub btnInfo1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo1.MouseLeave
        lblText1.Visible = False
    End Sub

    Private Sub btnInfo2_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo2.MouseHover
        Dim myloc As New Point
        myloc.X = btnInfo2.Location.X - lblText2.Width - 3
        myloc.Y = btnInfo2.Location.Y + 16
        lblText2.Location = myloc
        lblText2.Visible = True
    End Sub

    Private Sub btnInfo2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo2.MouseLeave
        lblText2.Visible = False
    End Sub

    ''' <summary>
    ''' F1 opens the help topic for this dialog, and marking the event handled stops it from
    ''' reaching parent controls.
    ''' </summary>
    Private Sub frmGlossary_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        MelneRia.clHelp.GetHelp(Me, "update_article", "")
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' SetItemChecked is called for each index; the update list holds one entry per shown column
    ''' name.
    ''' </summary>
    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
        For i = 0 To lstUpdate.Items.Count - 1
            lstUpdate.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub btnSelectNone_Click(sender As Object, e As EventArgs) Handles btnSelectNone.Click
        For i = 0 To lstUpdate.Items.Count - 1
            lstUpdate.SetItemChecked(i, False)
        Next
    End Sub
End Class
End Namespace
