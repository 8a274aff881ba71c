' Manages the upper list of sets in the set manager form: opening a set database, filling the list
' grid from it, and reacting to drag, keyboard, load and closing events. OpenGroupDatabase closes
' any previous database, attaches its event handlers, loads settings and then calls
' LoadListOfSets, which rebuilds the column metadata and writes one grid row per database record,
' shading records already present in GroupImage. A change of selected set goes through
' FillArticleSheet, which stores the workbook and restarts Timer1 so the article sheet is filled
' on the timer tick. Sheet writes are wrapped in UnprotectWorkbooks and ProtectWorkBooks, and
' CloseGroupAndStoreSettings detaches the same handlers that OpenGroupDatabase attaches.
Imports System.Data.Common

Imports SpreadsheetGear
Imports QDAPI
Imports SyveVik
Imports QDAPI.ArticleDatabase
Imports Ixdaza.CommonApi
Imports Ixdaza.EditorConnector
Imports Ixdaza.UserApi
Imports MelneRia
Imports LorsaTroGroupManager.My
Imports LorsaTro.WorkbookView
Imports LorsaTro.Common
Imports Qdv.GUI
Imports Qdv.VsConnector
Imports SyveVik.clArticleManagement


Partial Public Class frmSetManager
    Inherits System.Windows.Forms.Form
    Implements IEditColumns, IMultipleSets, QDVUserAPI.IExecutionContextProvider

#Region "Module Level Variables"


#End Region

    ''' <summary>
    ''' On mouse down, a row in 1..MaxRow with an empty quantity cell is remembered in ClickedRange
    ''' and Timer2 is started at 500 ms, and any non-null range returns True. On mouse up, True
    ''' comes back only for a row in range whose quantity cell holds text.
    ''' </summary>
    Friend Function OnDragableObject1(ByVal SelectedRange As IRange, ByVal MouseDown As Boolean) As Boolean
        If Not SelectedRange Is Nothing Then
            If MouseDown Then
                If SelectedRange.Row >= 1 And SelectedRange.Row <= MaxRow Then
                    If GroupValues(SelectedRange.Row, ColQuantity) Is Nothing OrElse
                   GroupValues(SelectedRange.Row, ColQuantity).Text = "" Then
                        ClickedRange = SelectedRange
                        Timer2.Interval = 500
                        Timer2.Start()
                    End If
                End If
                Return True
            Else
                If SelectedRange.Row >= 1 And SelectedRange.Row <= MaxRow Then
                    If Not GroupValues(SelectedRange.Row, ColQuantity) Is Nothing AndAlso
                   GroupValues(SelectedRange.Row, ColQuantity).Text <> "" Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' The second grid never offers a drag source, so GetDragObject2 is never asked for real data.
    ''' </summary>
    Friend Function OnDragableObject2(ByVal SelectedRange As IRange, ByVal MouseDown As Boolean) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Ends a pending edit in wbView2 first so the typed value is committed, then packs the whole
    ''' GroupImage under the DragArticleRefs format name, which a drop target must ask for by that
    ''' same name.
    ''' </summary>
    Friend Function GetDragObject1() As DataObject
        If wbView2.IsEditing Then wbView2.EndEdit()
        SelectRowAndStopTimer()
        Dim myDataObject As New DataObject()
        Dim formatD As DataFormats.Format = DataFormats.GetFormat(MelneRia.DragDrop.DragArticleRefs)
        myDataObject.SetData(formatD.Name, GroupImage)
        Return myDataObject
    End Function

    Friend Function GetDragObject2() As DataObject
        Return New DataObject()
    End Function

    ''' <summary>
    ''' _dbInfo is assigned before the Try, so it holds the new database info even when opening
    ''' fails and False is returned.
    ''' </summary>
    Private Function OpenGroupDatabase(ByVal databaseInfo As QDVDatabaseInfo) As Boolean
        _dbInfo = databaseInfo

        Try
            UnprotectWorkbooks()

            ' Clears rows 2..MaxRow of the previous list across all columns; with MaxRow = 5, rows
            ' 2 to 5 are emptied, and a list with no data rows (MaxRow 1) is left alone.
            If Not GroupDB Is Nothing Then
                If MaxRow > 1 Then
                    GroupSheet.Cells(2, 0, MaxRow, 0).EntireRow.ClearContents()
                End If
            End If


            ' Closing first also removes the four handlers, so the AddHandler calls below do not
            ' stack up duplicate subscriptions when another database is opened.
            CloseGroupAndStoreSettings()
            GroupDB = myAPI.OpenGroupDatabase(databaseInfo, False)
            AddHandler GroupDB.UserEventTriggering, AddressOf TriggerUserEvent
            AddHandler wbView1.MyZoomChanged, AddressOf ww_ZoomChanged
            AddHandler wbView2.MyZoomChanged, AddressOf ww_ZoomChanged
            AddHandler wbView2.ActiveTabChanged, AddressOf wbView2_ActiveTabChanged

            ' An encrypted database is refused in edit mode with a warning and a False result.
            If GroupDB.IsEncrypted AndAlso EditMode Then
                QDAPI.Common.MsgBox(Resources.Resources.CannotOpenInEditMode, MsgBoxStyle.Exclamation,
                                    Resources.Resources.General_Warning, Nothing)
                Return False
            End If

            ' When the API returns no database, Exit Function gives the default False; the Finally
            ' block still re-protects the workbooks.
            If Not GroupDB Is Nothing Then
                CurrentDbase.fullpath = databaseInfo.FullName
                CurrentDbase.path = databaseInfo.PathNo
                CurrentDbase.filename = databaseInfo.Name
            Else
                Exit Function
            End If


            ' -1 matches no RowID, so the next FillArticleSheet always treats the selected set as
            ' a change.
            CurrentGroupID = -1    'Not yet linked

            GroupImage = New ArticlesImage

            FullDatabaseIsPublicAndLocked = False
            ' The editing view button is disabled only for the Express license; export is enabled
            ' for every license.
            If LicenseVersion.WhichVersion = LicenseVersion.QDV7Versions.QDV7Express Then
                btnEditingView.Enabled = False
            Else
                btnEditingView.Enabled = True
            End If
            btnExport.Enabled = True


            ' Settings are loaded before the list is built from the newly opened database.
            Load_settings()
            LoadListOfSets()
            Return True
        Catch ex As QDAPIException
            ' Error 30105 gets a dedicated message, 30111 ends silently with False, and every
            ' other API error goes to the general error handler.
            If ex.ContainsErrorNumber(30105) Then
                QDAPI.Common.MsgBox(Resources.Resources.DatabaseOfSetsCreatedWithHigherVersionCantOpen,
                                    MsgBoxStyle.Exclamation, Resources.Resources.General_Warning, Nothing)
            ElseIf Not ex.ContainsErrorNumber(30111) Then
                Utility.MyError(ex, True)
            End If
            Return False
        Catch ex As Exception
            Utility.MyError(ex, True)
            Return False
        Finally
            ProtectWorkBooks()
        End Try
    End Function

    ''' <summary>
    ''' Returns an SQL WHERE clause for the current filter, or an empty string when no filter or the
    ''' "all sets" entry is selected. Quotes are doubled and the wildcards * and ? become % and _,
    ''' so Filter "Wall*" on column X gives " Where X like 'Wall%'".
    ''' </summary>
    Private Function getFilterCondition() As String
        If Filter <> "" And Filter <> Resources.Resources.SelectDatabase_Filter_AllSets Then
            ' In tree filtering mode the column comes from the TreeStructureBound global option;
            ' an empty column name means no filter at all.
            If FilterOnTree Then
                Dim FilterSort As String = SetSortColumnToTree(CInt(GetGlobalOptionValue("TreeStructureBound")))
                If FilterSort = "" Then
                    Return ""
                Else
                    Return String.Format(" Where {0} like '{1}'", FilterSort, Filter.Replace("'", "''").Replace("*", "%").Replace("?", "_"))
                End If
            Else
                If SortColumnID <> "" Then
                    Return String.Format(" Where {0} like '{1}'", SortColumnID, Filter.Replace("'", "''").Replace("*", "%").Replace("?", "_"))
                End If
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns False when the filter matched no record and the unfiltered list was loaded instead,
    ''' otherwise True; an exception is reported through Utility.MyError and leaves the result
    ''' unchanged. SetRow &gt; 0 selects that row afterwards, otherwise the previous selection is
    ''' restored when RestoreOfSelectedRange is set.
    ''' </summary>
    Friend Function LoadListOfSets(Optional ByVal SetRow As Integer = -1, Optional ByVal RestoreOfSelectedRange As Boolean = True) As Boolean

        Initialized = True

        Dim result As Boolean = True

        'First store the current selection
        Dim SelectedRange As IRange = Nothing
        If SetRow = -1 And RestoreOfSelectedRange Then
            SelectedRange = wbView1.RangeSelection
            If wbView1.RangeSelection.ColumnCount = 1 Then
                If Not VarInfoOnPosition Is Nothing AndAlso VarInfoOnPosition.ContainsKey(wbView1.RangeSelection.Column) Then
                    Dim FieldName As String = VarInfoOnPosition(wbView1.RangeSelection.Column)
                End If
            End If
        End If


        UnprotectWorkbooks()
        ' The previous OwnChangesBusy value is restored in Finally, so a nested call does not
        ' reset the flag of an outer caller.
        Dim OldOwnChangesBusy As Boolean = OwnChangesBusy
        OwnChangesBusy = True
        Dim selCMD As DbCommand = Nothing
        Dim reader As DbDataReader = Nothing

        Try
            VarCols = GetColumnDefinitionMap()
            ' VarInfoOnPosition starts empty here; the record loop writes only the positions it
            ' holds after ReInit and FillColumnHeaders.
            VarInfoOnPosition = New SortedList(Of Integer, String)

            ReInit(True)

            FillColumnHeaders()


            ShownNamesData.Clear()
            fieldnamesData.Clear()
            MnemonicsData.Clear()

            ' Builds the aligned lists of enterable columns: columns with AllowEntry 0, Reference
            ' and KeepDepths are skipped, and when two columns share a shown name only the first
            ' is kept, so the dictionaries never get a duplicate key.
            For Each colDef As ColumnDefiner In VarCols.Values
                If colDef.AllowEntry = 0 Then
                    Continue For
                End If
                Select Case colDef.ColumnId
                    Case "Reference", "KeepDepths"
                        Continue For
                    Case Else
                        If ShownNamesData.ContainsKey(colDef.ShownName("")) Then
                            Continue For
                        End If
                End Select
                ShownNamesData.Add(colDef.ShownName(""), colDef.ColumnId)
                fieldnamesData.Add(colDef.ShownName(""))
                MnemonicsData.Add(colDef.ColumnId, colDef.ShownName(""))
            Next

            ValidationListData.Clear()
            ' The shown names become validation list 3.
            ValidationListData.Add(3, fieldnamesData)

            selCMD = GroupDB.GetNewCommand
            selCMD.CommandText = "select RowID,* from " & GroupDB.DatabaseInfo.ViewName & _
                                 getFilterCondition()

            reader = selCMD.ExecuteReader
            ' A filter with no hits falls back to the full list instead of showing an empty grid,
            ' and the False result tells the caller.
            If Not reader.HasRows Then
                result = False
                reader.Close()
                selCMD.CommandText = "select RowID,* from " & GroupDB.DatabaseInfo.ViewName
                reader = selCMD.ExecuteReader
            End If

            ' CurrentRow is incremented before each write, so the first record lands on row 2 and
            ' MaxRow ends on the last written row; three records give MaxRow 4 and the label shows
            ' 3, and no records give MaxRow 1 and 0.
            Dim CurrentRow As Integer = 1
            Do While reader.Read
                CurrentRow += 1

                Dim RowID As Long = reader.GetInt64(reader.GetOrdinal("RowID"))

                'Is RowID in GroupImage
                For ImageIdx As Integer = 0 To GroupImage.Articles.Count - 1
                    If GroupImage.Articles(ImageIdx).RowID = RowID Then
                        'Yes
                        GroupValues.SetText(CurrentRow, ColQuantity, CStr(GroupImage.Articles(ImageIdx).Quantity))
                        GroupSheet.Cells(CurrentRow, ColQuantity, CurrentRow, Maxcol).Interior.Color = Colors.LightGray
                        GroupSheet.Cells(CurrentRow, SortColumn).Interior.Color =
                            SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(
                                clColorMixer.MixColors(System.Drawing.Color.LightYellow, System.Drawing.Color.LightGray))
                    End If
                Next

                For Each varinfoPos As Integer In VarInfoOnPosition.Keys
                    Dim FieldName As String = VarInfoOnPosition(varinfoPos)
                    Dim varInfo As ColumnDefiner = VarCols(FieldName)
                    ' Quantity has no field in the view and is never read from the reader;
                    ' KeepDepths stores 1 as "Y" and any other integer as "N".
                    Select Case FieldName
                        Case "Quantity" 'Not in view
                            Continue For
                        Case "KeepDepths"
                            GroupValues.SetText(CurrentRow, varinfoPos,
                                                If(reader.GetInt32(reader.GetOrdinal(FieldName)) = 1, "Y", "N"))
                            Continue For

                    End Select

                    ' Each value is read with the getter matching its column format; a format not
                    ' listed here leaves the cell untouched.
                    Select Case varInfo.FieldFormat
                        Case FieldFormat.Cutable
                            GroupValues.SetText(CurrentRow, varinfoPos, reader.GetString(reader.GetOrdinal(FieldName)))
                        Case FieldFormat.Number
                            GroupValues.SetNumber(CurrentRow, varinfoPos, reader.GetDouble(reader.GetOrdinal(FieldName)))
                        Case FieldFormat.Integer
                            GroupValues.SetNumber(CurrentRow, varinfoPos,
                                                  reader.GetInt64(reader.GetOrdinal(FieldName)))
                        Case FieldFormat.ReferenceNumber
                            GroupValues.SetText(CurrentRow, varinfoPos, reader.GetString(reader.GetOrdinal(FieldName)))
                        ' Dates come as a double converted by the connection manager; a date in
                        ' year 1900 shows as an empty cell, any other becomes an OLE automation
                        ' number so the sheet can format it as a date.
                        Case FieldFormat.DateTime
                            Dim dblValue As Double = reader.GetDouble(reader.GetOrdinal(FieldName))
                            Dim dttm As DateTime = GroupDB.ConMgr.ToDateTime(dblValue)
                            If dttm.Year = 1900 Then
                                GroupValues.SetText(CurrentRow, varinfoPos, "")
                            Else
                                Dim d As Double = dttm.ToOADate
                                GroupValues.SetNumber(CurrentRow, varinfoPos, d)
                            End If
                    End Select
                Next
            Loop

            reader.Close()
            selCMD.Dispose()
            MaxRow = CurrentRow
            lblPanel2Top.Text = String.Format(Resources.Resources.GRP_ListOfGroupsOfArticles, MaxRow - 1)
            AdaptDisplayReference()

            ' In GroupsOfArticles mode only the sort cell is selected, in the other modes the
            ' whole row; the article sheet is then refreshed for that row.
            If SetRow > 0 And SetRow <= MaxRow Then
                If CurrentViewMode = ViewMode.GroupsOfArticles Then
                    wbView1.RangeSelection = GroupSheet.Cells(SetRow, SortColumn)
                Else
                    wbView1.RangeSelection = GroupSheet.Cells(SetRow, SortColumn).EntireRow
                End If
                FillArticleSheet()
            ElseIf Not SelectedRange Is Nothing Then
                ' The previous selection is clipped to the used range minus header rows 0 and 1;
                ' if nothing is left, the first data row (row 2) is selected and the article sheet
                ' refreshed.
                If MaxRow > 1 AndAlso Not GroupSheet.UsedRange.Subtract(GroupSheet.Cells(0, 0, 1, 0).EntireRow).Intersect(SelectedRange) Is Nothing _
                Then
                    wbView1.RangeSelection = _
                        GroupSheet.UsedRange.Subtract(GroupSheet.Cells(0, 0, 1, 0).EntireRow).Intersect(SelectedRange)
                Else
                    If MaxRow > 1 Then
                        'Select first in list
                        If CurrentViewMode = ViewMode.GroupsOfArticles Then
                            wbView1.RangeSelection = GroupSheet.Cells(2, SortColumn)
                        Else
                            wbView1.RangeSelection = GroupSheet.Cells(2, SortColumn).EntireRow
                        End If
                        FillArticleSheet()
                    End If
                End If
            End If
            SetCorrespondingToViewMode()

        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            If reader IsNot Nothing Then reader.Close()
            If selCMD IsNot Nothing Then selCMD.Dispose()
            OwnChangesBusy = OldOwnChangesBusy
            ProtectWorkBooks()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Runs only when the active single-row selection points to a set other than CurrentGroupID,
    ''' when forced, or when ShowBlob is set; a non-numeric RowID cell counts as -1. The fill itself
    ''' happens on the Timer1 tick.
    ''' </summary>
    Private Sub FillArticleSheet(Optional ByVal forced As Boolean = False)
        Try
            Dim CurrentId As Long = -1
            If wbView1.RangeSelection.RowCount = 1 AndAlso Not _
                GroupSheet.Cells(wbView1.ActiveCell.Row, ColRowID) Is Nothing Then
                Dim idcell As IRange = GroupSheet.Cells(wbView1.ActiveCell.Row, ColRowID)
                CurrentId = CLng(IIf(IsNumeric(idcell.Value), idcell.Value, -1))
            End If
            If CurrentGroupID <> CurrentId Or forced = True Or Not ShowBlob Is Nothing Then

                StoreWorkbook()


                ' The article connector is torn down unless a new set is being selected.
                If Not clMyGuiConnector2 Is Nothing AndAlso Not SelectingNewSet Then
                    clMyGuiConnector2.DisConnectAll()
                    clMyGuiConnector2 = Nothing
                End If
                ' Stop then Start resets the 100 ms delay, so quick selection changes collapse
                ' into one tick.
                Timer1.Stop()
                Timer1.Interval = 100
                Timer1.Start()
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
            ' After an error the after-fill step is called here, since the timer may not have been
            ' started.
            OnAfterFillArticleSheet()
        End Try
    End Sub

    Private Sub frmGroupManager_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
        Handles Me.FormClosing
        ' Closing caused by the MDI parent is ignored here.
        If e.CloseReason <> CloseReason.MdiFormClosing Then

            If Not MainForm Is Nothing Then
                Dim EditorConnector As IEditorConnector = DirectCast(MainForm.MacroEditorConnector, IEditorConnector)
                If Not EditorConnector Is Nothing Then
                    If EditorConnector.IsEditorOpened Then
                        ' Macros belonging to the set database are closed while the macro editor
                        ' is open.
                        EditorConnector.CloseAllMacrosInMacroOwner(SetDbMacroOwner)
                    End If
                End If
            End If

            If CurrentViewMode = ViewMode.GroupsOfArticles Then
                AllowF7 = False
                AllowF8 = False
            End If

            ' In GroupsOfArticles mode the form closes only when the consistency check does not
            ' return NOK; otherwise the close is cancelled and nothing is stored.
            If CurrentViewMode <> ViewMode.GroupsOfArticles OrElse _
                CheckConsistencyOfGroup(True, True, True) <> ConsistencyResult.NOK Then

                StoreWorkbook()
                CloseGroupAndStoreSettings()
                clSetManagement.GroupManagerClosing(sender)
            Else
                e.Cancel = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Undoes OpenGroupDatabase: the same four handlers are detached before the database is closed,
    ''' and the current view mode's settings are saved. mTreeLoaded is cleared even when no database
    ''' is open.
    ''' </summary>
    Private Sub CloseGroupAndStoreSettings()
        If Not GroupDB Is Nothing Then
            RemoveHandler GroupDB.UserEventTriggering, AddressOf TriggerUserEvent
            RemoveHandler wbView1.MyZoomChanged, AddressOf ww_ZoomChanged
            RemoveHandler wbView2.MyZoomChanged, AddressOf ww_ZoomChanged
            RemoveHandler wbView2.ActiveTabChanged, AddressOf wbView2_ActiveTabChanged
            GroupDB.Close()
            GroupDB = Nothing
            VarCols = Nothing
            SaveOldLoadNewSettings(CurrentViewMode)
            Save_settings()
        End If
        mTreeLoaded = False
    End Sub

    Private Sub frmGroupManager_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles Me.KeyDown
        ' Keyboard shortcuts of the list are ignored in GroupsOfArticles mode.
        If CurrentViewMode = ViewMode.GroupsOfArticles Then Exit Sub

        If e.Control Then
            ' Ctrl plus a digit sets the quantity of the selected row through SelectArticle.
            If Utility.KeyIsDigit(e.KeyCode) Then
                Dim digit As Char = Utility.CNumPadNumberToASCIINumber(e.KeyCode)
                SelectArticle(wbView1.RangeSelection.Row, digit)
                e.Handled = True
            End If
            txtInput.SelectAll()
        Else
            ' In this branch e.Control is False, so navigation keys are resent to wbView1 without
            ' the "^" prefix, using the SendKeys code at the same index in KEY_SENDKEY_LIST as the
            ' key in KEY_LIST; other keys stay in txtInput.
            If txtInput.Focused Then
                Select Case e.KeyCode
                    Case Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                        wbView1.Focus()

                        SendKeys.Send(If(e.Control, "^", "") & Utility.KEY_SENDKEY_LIST(Array.IndexOf(Utility.KEY_LIST, e.KeyCode)))
                        e.Handled = True
                        Exit Sub
                    Case Else
                        Exit Sub
                End Select
            End If
            ' A letter or digit typed while the list or the tree has focus is moved, lowercased,
            ' into txtInput.
            If Not cmbFilter.Focused AndAlso (LastFocusedWbView Is wbView1 Or treeView.Focused) _
                AndAlso Utility.KeyIsLetterOrDigit(e.KeyCode) Then
                Dim digit As Char = Utility.CNumPadNumberToASCIINumber(e.KeyCode)
                txtInput.SelectAll()
                txtInput.Focus()
                SendKeys.Send(Char.ToLower(digit))
                e.Handled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rows outside 2..MaxRow are ignored. Without a digit, quantity becomes "1" when column 0
    ''' holds 0 and "0" otherwise. Digits typed while Ctrl stays down are appended: Ctrl+1 then
    ''' Ctrl+2 gives "12", because KeyUp clears mSelectingArticle only once Ctrl is released.
    ''' </summary>
    Private Sub SelectArticle(ByVal rowIdx As Integer, Optional ByVal digit As Char = vbNullChar)
        If rowIdx < 2 Or rowIdx > MaxRow Then
            Exit Sub
        End If
        Dim quantityText As String = "0"
        If digit = vbNullChar Then
            If GroupSheet.Cells(rowIdx, 0).Value = 0 Then quantityText = "1"
        Else
            If mSelectingArticle Then
                quantityText = GroupSheet.Cells(rowIdx, ColQuantity).Text & digit
            Else
                quantityText = CStr(digit)
            End If
            mSelectingArticle = True

        End If
        AdaptQuantity(quantityText)
    End Sub

    Private Sub frmGroupManager_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles Me.KeyUp
        If Not e.Control Then
            mSelectingArticle = False
        End If
        ' F7 and F8 without modifiers call InsertGroups with False and True.
        If e.Alt = False And e.Control = False And e.Shift = False Then
            If e.KeyCode = Keys.F7 Then
                InsertGroups(False)
                e.Handled = True
            End If
            If e.KeyCode = Keys.F8 Then
                InsertGroups(True)
                e.Handled = True
            End If
        End If
    End Sub

    Public Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        ' An API instance is created with empty arguments only when none has been supplied.
        If myAPI Is Nothing Then
            myAPI = New QDAPI.Common
            myAPI.InitializeAPI("", "", "", "", "", "", "", QDAPI.Common.Usage.NotSet, False, False, "")
        End If

        UnprotectWorkbooks()

        Try
            ' The article sheet is editable except its two header rows; header row 0 is styled
            ' over columns 0 to 16.
            ArticleSheet.Cells.Locked = False
            ArticleSheet.Cells(0, 0, 1, 0).EntireRow.Locked = True
            ArticleSheet.Cells(0, 0, 0, 16).Interior.Color = Colors.LightSteelBlue
            ArticleSheet.Cells(0, 0, 0, 16).Font.Bold = True
            SetCorrespondingToViewMode()
            AdaptRibbon()
            wbView2.Visible = False
            ' Initialized is set before FillArticleSheet so the first fill runs with the form
            ' ready.
            Initialized = True

            FillArticleSheet()
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try

    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub NewToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As EventArgs)
        CreateNewGroup()
    End Sub

    ''' <summary>
    ''' The source row needs to be a data row and to pass the interactive consistency check; the set
    ''' is stored, then refused if unsaved changes remain or the strict check is not OK.
    ''' </summary>
    Private Sub CloneGroup()
        If wbView1.RangeSelection.Row < 2 Then
            Exit Sub
        End If


        If CheckConsistencyOfGroup(True, True, True) = ConsistencyResult.NOK Then
            Exit Sub
        End If
        StoreWorkbook()

        ' The source row is taken before CreateNewGroup, because afterwards the active cell is the
        ' new set's row, which the copies below write to.
        Dim CurrentDuplicatedRow As Integer = wbView1.ActiveCell.Row
        If MustBeStored OrElse (Not clMyGuiConnector2 Is Nothing AndAlso clMyGuiConnector2.ChangesDone) Then
            QDAPI.Common.MsgBox(Resources.Resources.CannotCloneSetWhichIsEdited, MsgBoxStyle.Exclamation,
                          Resources.Resources.General_Warning, Nothing)
            Exit Sub
        End If

        If CheckConsistencyOfGroup(False, False, False) <> ConsistencyResult.OK Then
            QDAPI.Common.MsgBox(Resources.Resources.CannotCloneInconsistentSet, MsgBoxStyle.Exclamation,
                          Resources.Resources.General_Warning, Nothing)
            Exit Sub
        End If


        If CurrentDuplicatedRow < 1 Then Exit Sub

        Dim RowId As Long = CLng(wbView1.ActiveWorksheet.Cells(CurrentDuplicatedRow, ColRowID).Value)


        Dim newid As Long = CreateNewGroup()
        If newid = -1 Then
            Exit Sub
        End If
        ' The embedded Excel, Word and image blobs are copied by SQL from the source RowID to the
        ' new RowID; a newid of -1 stops before this.
        GroupDB.ConMgr.CreateCommand(
            "Update Groups Set EmbeddedExcel = (Select EmbeddedExcel From Groups Where RowID = " & RowId &
            ") Where RowID = " & newid).ExecuteNonQuery()
        GroupDB.ConMgr.CreateCommand(
            "Update Groups Set EmbeddedWord = (Select EmbeddedWord From Groups Where RowID = " & RowId &
            ") Where RowID = " & newid).ExecuteNonQuery()
        GroupDB.ConMgr.CreateCommand(
            "Update Groups Set SetImage = (Select SetImage From Groups Where RowID = " & RowId & ") Where RowID = " &
            newid).ExecuteNonQuery()

        ' The sheet is unprotected briefly to copy the Word and Excel columns into the new row.
        wbView1.ActiveWorksheet.Unprotect("")
        wbView1.ActiveWorksheet.Cells(wbView1.ActiveCell.Row, ColWord).Value =
            wbView1.ActiveWorksheet.Cells(CurrentDuplicatedRow, ColWord).Value
        wbView1.ActiveWorksheet.Cells(wbView1.ActiveCell.Row, ColExcel).Value =
            wbView1.ActiveWorksheet.Cells(CurrentDuplicatedRow, ColExcel).Value
        wbView1.ActiveWorksheet.Protect("")

        ' Forced, so the article sheet reloads even if the id check would skip it.
        FillArticleSheet(True)
    End Sub

    Private Sub DuplicateToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        CloneGroup()
    End Sub

End Class
