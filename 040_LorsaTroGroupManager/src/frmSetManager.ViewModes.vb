' Handles the set manager's switching between the Reduced, Standard and Editing view modes, and
' how the group sheet reacts to selection and sorting. ReducedView, StandardView and EditView are
' the entry points: the first two validate and store pending edits, then pass the target mode to
' SaveOldLoadNewSettings, and EditView closes the form and reopens it through clSetManagement.
' SaveOldLoadNewSettings saves the current layout into the per-mode settings and, when the mode
' really changes, restores the new mode's layout and calls SetCorrespondingToViewMode.
' SetCorrespondingToViewMode sets columns, locking, drag/drop behaviour and controls for that
' mode, and ends with SortGroups, which also recolours rows and rewrites the header row.
Imports LorsaTro.Data
Imports SpreadsheetGear

Partial Public Class frmSetManager
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEditColumns, MelneRia.IMultipleSets, QDVUserAPI.IExecutionContextProvider

#Region "iqdvButtons"


#End Region

#Region "Private Vars"

    'All Variable columns

    'Database, useful to get the field names

    'Rechte Spalte in du GroupSheet

#End Region

#Region "Public Vars"

    'Needed for playing around with elements of the Set

#End Region

    'Gibt an das alle Controls initialisiert wurden und die Bezüge zu den Excel-Blättern aufgebaut wurden
    'Gibt an ob eine Selektion im Form (derzeit sind nur die Strukturebenen components.lvTreeview betroffen) eine andere Selektion nach sich zieht

#Region "Set Columns"

#End Region

    ''' <summary>
    ''' The Group-View of a database (db.SetView) is showing a list of groups - so called sets or articles. the spreadsheet of articles is _GroupSheet, one article takes one single line.
    ''' As a first column, there is the selection column with the goal to select a set. (A set is one single line of the sheet). This first colum can be blank but hold the cursor.
    ''' As a second column, there is a column tu bu used as move index. (the number of rthis line). this column is useful to see, if there are any other cursors on the sheet.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>


    Private Sub wbView1_RangeSelectionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles wbView1.RangeSelectionChanged
        ' Nothing runs until the form reports that its controls and sheet references are ready.
        If Not Me.Initialized Then Return
        ' InAction guards against re-entry: this handler assigns WbView1.RangeSelection, which
        ' raises RangeSelectionChanged again, and the Finally block clears the flag even when an
        ' error is reported.
        Static InAction As Boolean
        If InAction Then Return
        InAction = True
        Try

            If Not (Me.LastFocusedWbView Is WbView1) Then
                If Not (SelectingNewSet) Then
                    ChangeLastSelectedView(wbView1)
                End If

            End If
            mSelectingArticle = False

            Dim myRowNr As Integer = WbView1.ActiveCell.Row
            Dim MyColNr As Integer = WbView1.ActiveCell.Column

            ' Outside Editing, selecting a data row (row 2 or below) copies that row's sort-column
            ' text into txtInput, unless the user is typing there.
            If Not CurrentViewMode = LorsaTro.Common.ViewMode.Editing And myRowNr > 1 AndAlso Not txtInput.Focused Then
                ' The flag is raised only around this assignment, so code that reads it sees this
                ' text change as made by the program.
                TextChangingByProgram = True
                txtInput.Text = GroupSheet.Cells(myRowNr, SortColumn).Text
                TextChangingByProgram = False


            End If

            ColumnSelected = False
            ' Row 1 holds the column headers, as AdaptInteriorColorGroups writes them there.
            ' Clicking a header marks ColumnSelected so the whole-row widening further down is
            ' skipped.
            If myRowNr = 1 And MyColNr <> 0 Then
                If CurrentViewMode = LorsaTro.Common.ViewMode.Editing Then
                    ' In Editing, a header click becomes a selection of that column's cells inside
                    ' the used range, minus the header rows above the data. If nothing remains,
                    ' the selection is left unchanged.
                    Dim myRange As IRange = WbView1.RangeSelection.EntireColumn.Intersect(GroupSheet.UsedRange)
                    If myRange IsNot Nothing Then myRange = myRange.Subtract(GroupSheet.Range(0, 0, 1, 0).EntireRow)

                    If Not myRange Is Nothing Then
                        WbView1.RangeSelection = myRange
                    End If


                End If
                ColumnSelected = True
            End If

            FillArticleSheet(False)
            If CurrentViewMode = LorsaTro.Common.ViewMode.Editing AndAlso Not SelectingNewSet Then WbView1.Select()

            ' Outside Editing, a data selection always grows to entire rows, so one click picks a
            ' whole set.
            If Not CurrentViewMode = LorsaTro.Common.ViewMode.Editing And Not ColumnSelected And Not WbView1.RangeSelection.IsEntireRows Then
                WbView1.RangeSelection = WbView1.RangeSelection.EntireRow
            End If
            ' In Editing, a selection that starts in the selection column (column 0) is widened to
            ' the whole row, except while a new set is being selected.
            If CurrentViewMode = LorsaTro.Common.ViewMode.Editing AndAlso WbView1.RangeSelection.Column = 0 Then
                If Not SelectingNewSet Then WbView1.RangeSelection = WbView1.RangeSelection.EntireRow
            End If


            AdaptRibbon()

        Catch ex As Exception
            MelneRia.Utility.MyError(ex, True)
        Finally
            InAction = False
        End Try


    End Sub


    ''' <summary>
    ''' Sorts the group rows by the current sort column and then recolours them. The sheet is
    ''' unprotected first and protected again in Finally, even if the sort fails.
    ''' </summary>
    Private Sub SortGroups()
        UnprotectWorkBooks()
        If VarCols.ContainsKey(SortColumnID) Then
            With VarCols(SortColumnID)
                ' A positive PositionOfField wins; otherwise the system position is used. For
                ' example, PositionOfField 0 and SystemPositionOfField 5 give column 5.
                SortColumn = If(.PositionOfField > 0, .PositionOfField, .SystemPositionOfField)
            End With
        End If

        If VarCols.ContainsKey(NormalSortColumnID) Then
            With VarCols(NormalSortColumnID)
                NormalSortColumn = If(.PositionOfField > 0, .PositionOfField, .SystemPositionOfField)
            End With
        End If


        Try
            ' The sort only runs when MaxRow is above 2, so a sheet with one data row is not
            ' sorted but is still recoloured.
            If Me.MaxRow > 2 Then
                Dim SortKey(1) As SpreadsheetGear.SortKey
                SortKey(0) = New SpreadsheetGear.SortKey(SortColumn, SpreadsheetGear.SortOrder.Ascending, SpreadsheetGear.SortDataOption.TextAsNumbers)
                ' The second key breaks ties on the first. Sorting by Description falls back to
                ' Reference, and any other sort column falls back to Description.
                If SortColumnID = "Description" Then
                    SortKey(1) = New SpreadsheetGear.SortKey(ColReference, SpreadsheetGear.SortOrder.Ascending, SpreadsheetGear.SortDataOption.TextAsNumbers)
                Else
                    SortKey(1) = New SpreadsheetGear.SortKey(ColDescription, SpreadsheetGear.SortOrder.Ascending, SpreadsheetGear.SortDataOption.TextAsNumbers)
                End If

                ' Rows 2 to MaxRow are sorted across columns 0 to 300 with no header row, so the
                ' header rows above stay in place.
                Me.GroupSheet.Cells(2, 0, Me.MaxRow, 300).Sort(SpreadsheetGear.SortOrientation.Rows, False, SortKey)
                ' After rows move, the row stored in StoredRowID is brought back into view.
                ShowRow(Me.StoredRowID)
            End If

            AdaptInteriorColorGroups()
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try
    End Sub

    ''' <summary>
    ''' Repaints the data area and rebuilds the header row. All data cells become transparent, the
    ''' sort column light yellow, and rows with a non-empty quantity light gray from ColQuantity to
    ''' Maxcol.
    ''' </summary>
    Private Sub AdaptInteriorColorGroups()
        If Me.MaxRow >= 2 Then
            Me.GroupSheet.Cells(2, 1, Me.MaxRow, Maxcol).Interior.Color = SpreadsheetGear.Colors.Transparent
            Me.GroupSheet.Cells(2, SortColumn, Me.MaxRow, SortColumn).Interior.Color = SpreadsheetGear.Colors.LightYellow
            For i As Integer = 2 To Me.MaxRow
                ' The quantity is read from GroupValues, but the colour is applied to the matching
                ' GroupSheet row.
                If Me.GroupValues.Item(i, ColQuantity) IsNot Nothing AndAlso Me.GroupValues.Item(i, ColQuantity).Text <> "" Then
                    Me.GroupSheet.Cells(i, ColQuantity, i, Maxcol).Interior.Color = SpreadsheetGear.Colors.LightGray

                    ' Where a gray row crosses the sort column, the cell gets a mix of light
                    ' yellow and light gray, so both markings stay visible.
                    Me.GroupSheet.Cells(i, SortColumn).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(QDAPI.clColorMixer.MixColors(System.Drawing.Color.LightYellow, System.Drawing.Color.LightGray))

                End If
            Next
        End If


        ' VarInfoOnPosition maps a sheet column to a column id. Each mapped column's header in row
        ' 1 is rewritten from its ColumnDefiner.
        For Each iColumn As Integer In VarInfoOnPosition.Keys

            Dim columnname As String = VarInfoOnPosition.Item(iColumn)

            Dim colDef As QDAPI.ColumnDefiner = VarCols.Item(columnname)
            Me.GroupSheet.Cells(1, iColumn).Value = colDef.ShownFieldNameL("")
        Next
        ' The headers were just rewritten, so the " >>" marker appears only on the current sort
        ' column. btnInput then shows that header text, marker included.
        Me.GroupSheet.Cells(1, Me.SortColumn).Value &= " >>"

        btnInput.Text = Me.GroupSheet.Cells(1, Me.SortColumn).Text

    End Sub

    Private Sub ReducedView()
        Try
            Me.OwnChangesBusy = True
            ' Leaving Editing requires a consistent group. NOK aborts the switch, and the Finally
            ' block still clears OwnChangesBusy. Either OK result lets the workbook be stored.
            If CurrentViewMode = LorsaTro.Common.ViewMode.Editing Then
                Select Case Me.CheckConsistencyOfGroup(True, True, True)
                    Case ConsistencyResult.NOK
                        Return
                    Case ConsistencyResult.OKButNotStored
                    Case ConsistencyResult.OKStored
                        'this should not happen
                End Select
                StoreWorkbook()
            End If

            ' The edit-mode GUI connector is disconnected and dropped before the form leaves the
            ' MDI parent and becomes an owned window of MainForm.
            If Me.clMyGuiConnector2 IsNot Nothing Then
                Me.clMyGuiConnector2.DisConnectAll()
                Me.clMyGuiConnector2 = Nothing
            End If
            Me.EditMode = False

            Me.WindowState = FormWindowState.Normal
            MelneRia.MDIChildHandler.RemoveForm(Me)

            Me.MdiParent = Nothing
            Me.Owner = MainForm

            ' The layout is saved and the new mode loaded before ShowAndHide and AdaptRibbon, so
            ' both see the new mode.
            Me.SaveOldLoadNewSettings(LorsaTro.Common.ViewMode.Reduced)
            ShowAndHide()
            AdaptRibbon()
        Finally
            Me.OwnChangesBusy = False
        End Try

    End Sub

    Sub StandardView()
        Try
            Me.OwnChangesBusy = True
            ' Follows the same steps as ReducedView, but targets Standard; a NOK consistency check
            ' also aborts here.
            If CurrentViewMode = LorsaTro.Common.ViewMode.Editing Then
                Select Case Me.CheckConsistencyOfGroup(True, True, True)
                    Case ConsistencyResult.NOK
                        Return
                    Case ConsistencyResult.OKButNotStored
                    Case ConsistencyResult.OKStored
                        'this should not happen
                End Select
                StoreWorkbook()
            End If

            If Me.clMyGuiConnector2 IsNot Nothing Then
                Me.clMyGuiConnector2.DisConnectAll()
                Me.clMyGuiConnector2 = Nothing
            End If
            Me.EditMode = False

            Me.WindowState = FormWindowState.Normal
            MelneRia.MDIChildHandler.RemoveForm(Me)

            Me.MdiParent = Nothing
            Me.Owner = MainForm

            Me.SaveOldLoadNewSettings(LorsaTro.Common.ViewMode.Standard)
            ShowAndHide()
            AdaptRibbon()
        Finally
            Me.OwnChangesBusy = False
        End Try

    End Sub

    ''' <summary>
    ''' Switches to Editing by closing this form and opening a new group manager. Each blocking
    ''' condition below shows a warning and returns without changing anything.
    ''' </summary>
    Private Sub EditView()
        If Me.FullDatabaseIsPublicAndLocked Then Return
        Try
            Me.OwnChangesBusy = True
            If Me._dbInfo.ConnectionManager.IsReadOnly() Then
                QDAPI.Common.MsgBox(My.Resources.MsgBoxDatabaseIsReadOnly, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                Return
            End If

            ' Only one edit-mode manager is allowed per database, checked by its full path.
            If clSetManagement.ExistsInEditMode(CurrentDataBase.fullpath) Then
                QDAPI.Common.MsgBox(My.Resources.ThisDatabaseOdSetsAlreadyOpen, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                Return
            End If

            If Me.GroupDB.IsEncrypted Then
                QDAPI.Common.MsgBox(My.Resources.CannotOpenInEditMode, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                Return
            End If

            ' Passing the current mode only saves this form's layout, because nothing is loaded
            ' when the mode does not change. It has to run before Close so the saved values come
            ' from this form.
            Me.SaveOldLoadNewSettings(CurrentViewMode)

            Me.Close()
            ' The new manager gets the same database info and API, the flag True, and StoredRowID
            ' so it can restore the current row.
            clSetManagement.OpenNewGroupManager(Me._dbInfo, Me.myAPI, True, Me.StoredRowID)
        Finally
            Me.OwnChangesBusy = False
        End Try

    End Sub

    Private Sub SaveFilters()
        ' Copies the combo items into a list. The first item is the "all sets" entry added by
        ' LoadFilters and is dropped before storing. For example, [All, A, B] is stored as [A, B].
        Dim Item(cmbFilter.Items.Count - 1) As String
        cmbFilter.Items.CopyTo(Item, 0)
        Dim myList As List(Of String) = Item.ToList
        ' With only the "all sets" entry present, the stored filters are left as they were rather
        ' than cleared.
        If myList.Count > 1 Then
            myList.RemoveAt(0)
            MySettings.Filters = myList
        End If
    End Sub

    Private Sub LoadFilters()
        Me.cmbFilter.Items.Clear()
        Me.cmbFilter.Items.Add(My.Resources.SelectDatabase_Filter_AllSets)
        If MySettings.Filters IsNot Nothing Then
            ' The stored list is sorted in place and added after the fixed "all sets" entry, which
            ' stays at index 0.
            MySettings.Filters.Sort()
            Me.cmbFilter.Items.AddRange(MySettings.Filters.ToArray)
        End If
        ' mSelectionInProgress marks selecting index 0 as done by the program.
        mSelectionInProgress = True
        cmbFilter.SelectedIndex = 0
        mSelectionInProgress = False
    End Sub

    ''' <summary>
    ''' First saves the size, location, panel widths, panel visibility, tree flag and sort column of
    ''' the current mode. Then, only if the mode changes, it applies the stored settings of
    ''' newViewMode.
    ''' </summary>
    Private Sub SaveOldLoadNewSettings(newViewMode As LorsaTro.Common.ViewMode)
        Dim myCurrentViewInfo As Settings.ViewSettings = MySettings.myViewSettings(CurrentViewMode)

        myCurrentViewInfo.size = Me.Size
        myCurrentViewInfo.location = Me.Location
        myCurrentViewInfo.width1 = Me.Panel1.Width
        myCurrentViewInfo.width2 = Me.Panel2.Width
        myCurrentViewInfo.width3 = Me.Panel3.Width
        myCurrentViewInfo.Panel1Visible = Me.Panel1.Visible
        myCurrentViewInfo.Panel2Visible = Me.Panel2.Visible
        myCurrentViewInfo.Panel3Visible = Me.Panel3.Visible
        myCurrentViewInfo.showtree = mShowtree
        myCurrentViewInfo.SortColumnId = NormalSortColumnID
        SaveFilters()
        ' While in Standard, settings that were never saved (width 0) are seeded. Editing copies
        ' the current layout, and Reduced gets size 232x67 with the current location and panels.
        ' Reduced always takes over Standard's sort column.
        If CurrentViewMode = LorsaTro.Common.ViewMode.Standard Then
            Dim myEditViewInfo As Settings.ViewSettings = MySettings.myViewSettings(LorsaTro.Common.ViewMode.Editing)
            If myEditViewInfo.size.Width = 0 Then
                myEditViewInfo.size = Me.Size
                myEditViewInfo.location = Me.Location
                myEditViewInfo.width1 = Me.Panel1.Width
                myEditViewInfo.width2 = Me.Panel2.Width
                myEditViewInfo.width3 = Me.Panel3.Width
                myEditViewInfo.Panel1Visible = Me.Panel1.Visible
                myEditViewInfo.Panel2Visible = Me.Panel2.Visible
                myEditViewInfo.Panel3Visible = Me.Panel3.Visible
                myEditViewInfo.showtree = mShowtree
                myEditViewInfo.SortColumnId = NormalSortColumnID
            End If

            Dim myReducedViewInfo As Settings.ViewSettings = MySettings.myViewSettings(LorsaTro.Common.ViewMode.Reduced)
            myReducedViewInfo.SortColumnId = NormalSortColumnID
            If myReducedViewInfo.size.Width = 0 Then
                myReducedViewInfo.size = New Size(232, 67)
                myReducedViewInfo.location = Me.Location
                myReducedViewInfo.width1 = Me.Panel1.Width
                myReducedViewInfo.width2 = Me.Panel2.Width
                myReducedViewInfo.width3 = Me.Panel3.Width
                myReducedViewInfo.Panel1Visible = Me.Panel1.Visible
                myReducedViewInfo.Panel2Visible = Me.Panel2.Visible
                myReducedViewInfo.Panel3Visible = Me.Panel3.Visible
                myReducedViewInfo.showtree = mShowtree

            End If

        End If

        'Get new settings
        If newViewMode <> CurrentViewMode Then
            ' The backing field is set directly. LastNonEditViewMode records only Reduced or
            ' Standard.
            _CurrentViewMode = newViewMode
            If Not newViewMode = LorsaTro.Common.ViewMode.Editing Then
                Me.LastNonEditViewMode = newViewMode
            End If

            Dim myNewViewSettings As Settings.ViewSettings = MySettings.myViewSettings(CurrentViewMode)

            ' Only Standard restores the saved size. Reduced always uses 242x70, and Editing keeps
            ' the current size and location.
            If Not CurrentViewMode = LorsaTro.Common.ViewMode.Editing Then
                If CurrentViewMode = LorsaTro.Common.ViewMode.Standard Then
                    Me.Size = myNewViewSettings.size
                Else
                    Me.Size = New Size(242, 70)

                End If
                Me.Location = myNewViewSettings.location
            End If

            Me.Splitter1.Visible = True
            Me.Splitter2.Visible = True
            ' Reduced hides Splitter2 and panel 3. The saved panel-3 visibility is applied right
            ' after, but SetCorrespondingToViewMode hides panel 3 again for Reduced.
            If CurrentViewMode = LorsaTro.Common.ViewMode.Reduced Then
                Me.Splitter2.Visible = False
                SetPanel3Visible(False)
            End If
            Me.Panel1.Width = myNewViewSettings.width1
            Me.Panel2.Width = myNewViewSettings.width2
            Me.Panel3.Width = myNewViewSettings.width3
            Me.Panel1.Visible = myNewViewSettings.Panel1Visible
            Me.Panel2.Visible = myNewViewSettings.Panel2Visible
            SetPanel3Visible(myNewViewSettings.Panel3Visible)

            Me.mShowtree = myNewViewSettings.showtree

            Me.NormalSortColumnID = myNewViewSettings.SortColumnId
            ' The sort column index is resolved like in SortGroups: positive PositionOfField,
            ' otherwise SystemPositionOfField.
            NormalSortColumn = If(Me.VarCols(Me.NormalSortColumnID).PositionOfField > 0, Me.VarCols(Me.NormalSortColumnID).PositionOfField, Me.VarCols(Me.NormalSortColumnID).SystemPositionOfField)
            If Me.mShowtree Then
                SortColumnID = NormalSortColumnID
                SortColumn = NormalSortColumn
            Else
                Me.SortColumnID = NormalSortColumnID
                Me.SortColumn = NormalSortColumn
            End If
            ' Filters are reloaded and the mode-specific layout built before AdaptToNrFields runs.
            LoadFilters()

            'edit/standard or reduced?
            SetCorrespondingToViewMode()

            AdaptToNrFields()
        End If


    End Sub

    ''' <summary>
    ''' Applies the per-mode sheet layout, locking, view behaviour and control visibility. The
    ''' workbooks are unprotected for the whole method and protected again in Finally.
    ''' </summary>
    Private Sub SetCorrespondingToViewMode()
        UnprotectWorkBooks()
        Try
            ' All columns from 1 to Maxcol are hidden first, and each mode then unhides only what
            ' it shows.
            GroupSheet.Cells(0, 1, 0, Maxcol).EntireColumn.Hidden = True
            Select Case Me.CurrentViewMode
                Case LorsaTro.Common.ViewMode.Reduced
                    btnFilter.Visible = False
                    cmbFilter.Visible = False
                    ' The selection moves to row 2, column 0 before freeze panes are turned off
                    ' and on, so the freeze is placed again at that cell.
                    WbView1.RangeSelection = WbView1.ActiveWorksheet.Cells(2, 0)
                    WbView1.ActiveWorksheetWindowInfo.FreezePanes = False
                    WbView1.ActiveWorksheetWindowInfo.FreezePanes = True
                    GroupSheet.Cells(0, 0).EntireColumn.Hidden = True
                    GroupSheet.Cells(0, 1).EntireColumn.Hidden = False
                    ' Reduced shows only column 1 and the sort column.
                    GroupSheet.Cells(0, Me.SortColumn).EntireColumn.Hidden = False
                    WbView2.Visible = False
                Case LorsaTro.Common.ViewMode.Standard
                    btnFilter.Visible = True
                    cmbFilter.Visible = True
                    WbView1.RangeSelection = WbView1.ActiveWorksheet.Cells(2, 0)
                    WbView1.ActiveWorksheetWindowInfo.FreezePanes = False
                    WbView1.ActiveWorksheetWindowInfo.FreezePanes = True
                    GroupSheet.Cells(0, 0).EntireColumn.Hidden = True
                    GroupSheet.Cells(0, 1, 0, Maxcol).EntireColumn.Hidden = False
                    WbView2.Visible = True

                ' Editing shows column 0 as the narrow, locked, light-blue selection column with
                ' borders. Its width ends at 2 and its top cell is emptied.
                Case LorsaTro.Common.ViewMode.Editing
                    btnFilter.Visible = True
                    cmbFilter.Visible = True
                    GroupSheet.Cells(0, 0).EntireColumn.Hidden = False
                    GroupSheet.Cells(0, 0).EntireColumn.ColumnWidth = 3
                    GroupSheet.Cells(0, 0).EntireColumn.Locked = True
                    GroupSheet.Cells(0, 0).EntireColumn.Interior.Color = SpreadsheetGear.Colors.LightSteelBlue
                    GroupSheet.Cells(0, 0).EntireColumn.Borders(SpreadsheetGear.BordersIndex.InsideHorizontal).LineStyle = SpreadsheetGear.LineStyle.Continuous
                    GroupSheet.Cells(0, 0).EntireColumn.Borders(SpreadsheetGear.BordersIndex.EdgeRight).LineStyle = SpreadsheetGear.LineStyle.Continuous
                    GroupSheet.Cells(0, 0).EntireColumn.Borders(SpreadsheetGear.BordersIndex.EdgeLeft).LineStyle = SpreadsheetGear.LineStyle.Continuous
                    GroupSheet.Cells(0, 0).EntireColumn.ColumnWidth = 2
                    GroupSheet.Cells(0, 0).Value = ""

                    GroupSheet.Cells(0, 1, 0, Maxcol).EntireColumn.Hidden = False
                    WbView2.Visible = True
            End Select

            Select Case Me.CurrentViewMode
                ' In Reduced and Standard every column except column 1 is locked, and the article
                ' sheet is fully locked. Editing hides column 1 and unlocks the article sheet,
                ' except its first two rows.
                Case LorsaTro.Common.ViewMode.Reduced, LorsaTro.Common.ViewMode.Standard
                    GroupSheet.Cells(0, 0, 0, Maxcol).EntireColumn.Locked = True
                    GroupSheet.Cells(0, 1).EntireColumn.Locked = False
                    GroupSheet.Cells(0, 1).EntireColumn.Hidden = False
                    ArticleSheet.Cells.Locked = True
                Case LorsaTro.Common.ViewMode.Editing
                    GroupSheet.Cells(0, 1).EntireColumn.Hidden = True
                    ArticleSheet.Cells.Locked = False
                    ArticleSheet.Cells(0, 0, 1, 14).EntireRow.Locked = True
            End Select

            ' wbView1 handles its own edits and never scrolls above row 2. Outside Editing it is a
            ' drag source with whole-row selection from row 2; in Editing it accepts drops
            ' instead.
            Dim myViewBehaviour As New MelneRia.MyWorkbookView.ViewBehavior
            myViewBehaviour.OwnEdit = True
            myViewBehaviour.MinRowForScrollUp = 2
            Select Case Me.CurrentViewMode
                Case LorsaTro.Common.ViewMode.Reduced, LorsaTro.Common.ViewMode.Standard
                    myViewBehaviour.OnDragableObject = AddressOf OnDragableObject1
                    myViewBehaviour.GetDragObject = AddressOf GetDragObject1
                    myViewBehaviour.SelectEntireRows = True
                    myViewBehaviour.MinRowForSelectedEntireRows = 2
                Case LorsaTro.Common.ViewMode.Editing
                    myViewBehaviour.OnDropableDestination = AddressOf OnDropableDestination1
                    myViewBehaviour.SelectEntireRows = False
            End Select


            Me.wbView1.SetBehavior(myViewBehaviour)

            ' wbView2 allows no edit commands or drag in Reduced, both dragging and dropping in
            ' Standard, and in Editing accepts drops and format painting.
            myViewBehaviour = New MelneRia.MyWorkbookView.ViewBehavior
            myViewBehaviour.OwnEdit = False
            Select Case Me.CurrentViewMode
                Case LorsaTro.Common.ViewMode.Reduced
                    Me.wbView2.AllowEditCommands = False
                Case LorsaTro.Common.ViewMode.Standard
                    Me.wbView2.AllowEditCommands = True
                    myViewBehaviour.OnDragableObject = AddressOf OnDragableObject2
                    myViewBehaviour.GetDragObject = AddressOf GetDragObject2
                    myViewBehaviour.OnDropableDestination = AddressOf OnDropableDestination2

                Case LorsaTro.Common.ViewMode.Editing

                    Me.wbView2.AllowEditCommands = False
                    myViewBehaviour.OnDropableDestination = AddressOf OnDropableDestination2
                    myViewBehaviour.AllowFormatPainting = True
            End Select

            Me.wbView2.SetBehavior(myViewBehaviour)


            AdaptCaptionText()

            Dim myTreeBoundField As QDAPI.QDVDatabase.IndexFields = Me.GetGlobalOptionValue("TreeStructureBound")
            lblPanel1Top.Text = String.Format(My.Resources.GRP_TreeviewBasedOn, myTreeBoundField.ToString)
            ' MaxRow - 1 is shown as the number of groups.
            lblPanel2Top.Text = String.Format(My.Resources.GRP_ListOfGroupsOfArticles, Me.MaxRow - 1)
            FormulaBar1.Visible = CurrentViewMode = LorsaTro.Common.ViewMode.Editing
            Panel4.Visible = CurrentViewMode <> LorsaTro.Common.ViewMode.Editing
            Select Case Me.CurrentViewMode
                Case LorsaTro.Common.ViewMode.Reduced
                    SetPanel3Visible(False)
                    Splitter2.Visible = False
                    ' Reduced fixes the sort column at width 40 and the quantity column at 5, and
                    ' hides the input box.
                    GroupSheet.Cells(0, SortColumn).EntireColumn.ColumnWidth = 40
                    GroupSheet.Cells(0, ColQuantity).EntireColumn.ColumnWidth = 5
                    btnInput.Visible = False
                    txtInput.Visible = False
                Case LorsaTro.Common.ViewMode.Standard
                    btnInput.Visible = True
                    txtInput.Visible = True
                Case LorsaTro.Common.ViewMode.Editing

                    btnInput.Visible = True
                    txtInput.Visible = True
            End Select

            ' Reduced and Standard each show the button for the other mode and set their own
            ' border. Editing keeps the current buttons and border.
            Select Case Me.CurrentViewMode
                Case LorsaTro.Common.ViewMode.Reduced
                    btnReducedView.Visible = False
                    btnStandardView.Visible = True
                    Me.MaximizeBox = False
                    Me.MinimizeBox = False
                    Me.FormBorderStyle = FormBorderStyle.Fixed3D
                Case LorsaTro.Common.ViewMode.Standard
                    btnReducedView.Visible = True
                    btnStandardView.Visible = False
                    Me.MaximizeBox = True
                    Me.MinimizeBox = False
                    Me.FormBorderStyle = FormBorderStyle.Sizable

                    'allow to switch directly between the views
                Case LorsaTro.Common.ViewMode.Editing


            End Select

            AdaptRightMouseMenues()
            AdaptToVisibleArea()
            ShowTree(mShowtree)
            ' SortGroups runs last so that colours and header text match the final sort column and
            ' visible columns.
            SortGroups()
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try

    End Sub

End Class
