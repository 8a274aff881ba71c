''' <summary>
''' Keeps a shared registry of open set-manager windows and pushes the shared settings (F7/F8
''' permission and active estimate) to every registered window whenever they change.
''' OpenGroupManager reuses a window already showing the same database name, while
''' OpenNewGroupManager loads the groups first and registers the window only if loading succeeds.
''' Initialize must run before any window is opened, because new windows are parented to or owned by
''' the stored main form. Closing windows call GroupManagerClosing to leave the registry. clUndo
''' records one window's spreadsheet edits as paired redo/undo action objects and replays them
''' through PerformAction.
''' </summary>
Public Class clSetManagement

    ''' <summary>
    ''' Holds only windows whose LoadGroups succeeded; the settings setters and the lookups below
    ''' loop over this list.
    ''' </summary>
    Public Shared GroupManagers As New List(Of frmSetManager)
    ''' <summary>
    ''' The main window the managers are shown in (MDI children in edit mode, owned windows otherwise).
    ''' </summary>
    Private Shared Mainform As Elegant.Ui.MainForm
    ''' <summary>
    ''' Handlers receive completed by reference, so they can report back whether they handled the
    ''' insertion.
    ''' </summary>
    Public Shared Event MyInsertGroups(sender As frmSetManager, ByVal Groupimage As QDAPI.ArticleDatabase.ArticlesImage, Overwrite As Boolean, ByRef completed As Boolean)

    Public Shared Sub Initialize(MyMainForm As Elegant.Ui.MainForm)
        Mainform = MyMainForm
    End Sub

    Private Shared _AllowF7F8 As Boolean = False
    ''' <summary>
    ''' The setter copies the value into every registered window; windows opened later read it in
    ''' OpenNewGroupManager.
    ''' </summary>
    Public Shared Property AllowF7F8 As Boolean
        Get
            AllowF7F8 = _AllowF7F8
        End Get
        Set(value As Boolean)
            _AllowF7F8 = value
            For Each item In GroupManagers
                item.AllowF7F8 = value
            Next
        End Set
    End Property

    Private Shared _ActiveEstimate As QDAPI.Estimate = Nothing
    ''' <summary>
    ''' Works like AllowF7F8: setting it updates every open window, and new windows copy the current
    ''' value when created.
    ''' </summary>
    Public Shared Property ActiveEstimate As QDAPI.Estimate
        Get
            ActiveEstimate = _ActiveEstimate
        End Get
        Set(value As QDAPI.Estimate)
            _ActiveEstimate = value
            For Each item In GroupManagers
                item.ActiveEstimate = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Because completed is ByRef in both the method and the event, a handler's assignment reaches
    ''' the caller; with no handlers attached it keeps the caller's value.
    ''' </summary>
    Public Shared Sub raiseMyInsertGroups(sender As frmSetManager, Groupimage As QDAPI.ArticleDatabase.ArticlesImage, Overwrite As Boolean, ByRef completed As Boolean)
        RaiseEvent MyInsertGroups(sender, Groupimage, Overwrite, completed)
    End Sub

    ''' <summary>
    ''' If sender is not in the list, Remove simply finds nothing and the list is unchanged.
    ''' </summary>
    Public Shared Sub GroupManagerClosing(sender As Object)
        GroupManagers.Remove(sender)
        MelneRia.MDIChildHandler.RemoveForm(sender)
    End Sub

    ''' <summary>
    ''' Database names are compared case-insensitively and the first match is returned; otherwise a
    ''' non-edit window is opened, which can still be Nothing if loading fails.
    ''' </summary>
    Public Shared Function OpenGroupManager(path As Integer, filename As String, dbase As String, MyAPI As QDAPI.Common) As frmSetManager
        For Each item In GroupManagers
            If item.getdatabaseName.ToLower = dbase.ToLower() Then
                Return item
            End If
        Next
        Return OpenNewGroupManager(path, filename, dbase, MyAPI, False)
    End Function

    Public Shared Function OpenNewGroupManager(path As Integer, filename As String, dbase As String, myapi As QDAPI.Common, EditMode As Boolean, Optional RowID As Long = -1) As frmSetManager
        ' Resolves the path index and file name into database info, then defers to the overload
        ' below.
        Return OpenNewGroupManager(myapi.GetDatabaseInfo(path, filename), myapi, EditMode, RowID)
    End Function

    Public Shared Function OpenNewGroupManager(databaseInfo As QDAPI.QDVDatabaseInfo, myapi As QDAPI.Common, EditMode As Boolean, Optional RowID As Long = -1) As frmSetManager
        ' At most one edit-mode window per database full path is allowed; a second request shows a
        ' warning and returns Nothing.
        If EditMode AndAlso ExistsInEditMode(databaseInfo.FullName) Then
            QDAPI.Common.MsgBox(My.Resources.Resources.ThisDatabaseOdSetsAlreadyOpen, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Return Nothing
        End If

        Dim Groupmanager As New frmSetManager(Mainform, EditMode, myapi)
        Groupmanager.AllowF7F8 = AllowF7F8
        Groupmanager.ActiveEstimate = ActiveEstimate
        ' RowID defaults to -1 and is passed straight to LoadGroups; on failure the form is closed
        ' and never registered.
        If Groupmanager.LoadGroups(databaseInfo, RowID) Then
            GroupManagers.Add(Groupmanager)
            If EditMode Then
                ' Edit-mode windows become MDI children tracked by the child handler, while other
                ' windows are only owned by the main form.
                Groupmanager.MdiParent = Mainform
                MelneRia.MDIChildHandler.AddForm(Groupmanager, True)
            Else
                Groupmanager.Owner = Mainform
            End If
            Return Groupmanager
        Else
            Groupmanager.Close()
            Return Nothing
        End If
    End Function

    Public Shared Function ExistsInEditMode(fullpath As String) As Boolean
        For Each item In GroupManagers
            ' Full paths are matched case-insensitively, so "C:\A.db" and "c:\a.db" count as the
            ' same database.
            If item.CurrentViewMode = LorsaTro.Common.ViewMode.EDIT AndAlso item.CurrentDataBase.fullpath.ToLower() = fullpath.ToLower Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Sub GroupDBChanged(fullpath As String)
        For Each item In GroupManagers
            ' Windows whose database has no full path are skipped before the case-insensitive
            ' comparison.
            If Not (item.CurrentDataBase.fullpath Is Nothing) AndAlso item.CurrentDataBase.fullpath.ToLower = fullpath.ToLower Then

                item.RefreshSets()
            End If
        Next
    End Sub

End Class

Public Class clUndo
    Inherits MelneRia.clUndoBase2

    Private frmSetManager As frmSetManager
    Private wbView2 As MelneRia.MyWorkbookView

    ''' <summary>
    ''' The base class receives the window's workbook view and the ribbon undo/redo menu commands.
    ''' </summary>
    Public Sub New(frmSetManager As frmSetManager)
        MyBase.New(frmSetManager, frmSetManager.wbView2, Nothing, Elegant.Ui.ApplicationCommands.UndoMenu, Elegant.Ui.ApplicationCommands.RedoMenu)
        Me.frmSetManager = frmSetManager
        wbView2 = frmSetManager.wbView2
    End Sub

    Private Class AdaptNrFieldsData
        Public NrOfFields As Integer
    End Class

    ''' <summary>
    ''' The field count is stored as the workbook name QDV_System_NrFields with a formula such as
    ''' "=5"; the old count is read by dropping the leading "=", giving 5, and is 0 when the name
    ''' does not exist yet.
    ''' </summary>
    Public Sub AdaptNrOfFields(ByVal NewNrFields As Integer)
        Dim OldNrOfFields As Integer = 0
        If Not (wbView2.ActiveWorkbook.Names("QDV_System_NrFields") Is Nothing) Then

            OldNrOfFields = CInt(wbView2.ActiveWorkbook.Names("QDV_System_NrFields").RefersTo.Substring(1))
            wbView2.ActiveWorkbook.Names("QDV_System_NrFields").RefersTo = "=" & NewNrFields
        Else
            wbView2.ActiveWorkbook.Names.Add("QDV_System_NrFields", "=" & NewNrFields)
        End If

        frmSetManager.AdaptToNrFields()

        Dim actionData As New AdaptNrFieldsData
        actionData.NrOfFields = NewNrFields
        ' The redo entry holds the new count and the undo entry holds the old one; PerformAction
        ' applies either one the same way.
        CurrentTransaction.RedoActions.Add(GetRedoActionId(), actionData)

        Dim reverseactionData As New AdaptNrFieldsData
        reverseactionData.NrOfFields = OldNrOfFields
        CurrentTransaction.UndoActions.Add(GetUndoActionId(), reverseactionData)

    End Sub
    Private Class AddArticlesOrGroupsToGroupData
        Public RowIDInGroup As Long
        Public ArticlesImage As QDAPI.ArticleDatabase.ArticlesImage
        Public RowToInsert As Integer
    End Class

    ''' <summary>
    ''' AlsoUndo is False when PerformAction replays a redo, so replaying does not record new
    ''' actions.
    ''' </summary>
    Public Sub AddArticlesOrGroupsToGroup(RowIdInGroup As Long, ArticlesImage As QDAPI.ArticleDatabase.ArticlesImage, RowToInsert As Integer, AlsoUndo As Boolean)

        Try

            Dim ws As SpreadsheetGear.IWorksheet = wbView2.ActiveWorkbook.Worksheets.Item(0)

            Dim iValues As SpreadsheetGear.Advanced.Cells.IValues = ws

            Dim nrofrows As Integer = ArticlesImage.Articles.Count
            ' An empty image inserts no rows and records no undo step.
            If nrofrows > 0 Then

                Try
                    frmSetManager.UnprotectWorkbooks()
                    'inserting into excel

                    wbView2.RangeSelection = ws.Range(RowToInsert, 0, RowToInsert + nrofrows - 1, 0).EntireRow
                    ws.Range(RowToInsert, 0, RowToInsert + nrofrows - 1, 0).EntireRow.Insert()
                    ws.Range(RowToInsert, 0, RowToInsert + nrofrows - 1, 0).EntireRow.Locked = False
                    frmSetManager.MaxRow2 += nrofrows
                    For i As Integer = 0 To nrofrows - 1
                        Dim art = ArticlesImage.Articles(i)
                        Dim row = i + RowToInsert

                        ' Column layout: 0 quantity, 1 description, 2 reference, 3 family, 4
                        ' manufacturer, 5 user field, 6 path number, 7 database name.
                        iValues.SetText(row, 1, art.Description)
                        iValues.SetText(row, 2, art.Reference)
                        iValues.SetText(row, 3, art.Family)
                        iValues.SetText(row, 4, art.Manufacturer)
                        iValues.SetText(row, 5, art.UserDefinedField)

                        iValues.SetNumber(row, 6, art.Path)
                        iValues.SetText(row, 7, art.DatabaseName)
                        iValues.SetNumber(row, 0, art.Quantity)

                        art = Nothing

                    Next

                    If AlsoUndo Then
                        'undo
                        Dim actionData As New AddArticlesOrGroupsToGroupData
                        actionData.RowIDInGroup = RowIdInGroup
                        actionData.ArticlesImage = ArticlesImage
                        actionData.RowToInsert = RowToInsert
                        CurrentTransaction.RedoActions.Add(GetRedoActionId(), actionData)

                        ' Undoing the insertion deletes the rows that were selected above.
                        Dim reverseactionData As New RemoveArticlesData
                        reverseactionData.Range = wbView2.RangeSelection
                        CurrentTransaction.UndoActions.Add(GetUndoActionId(), reverseactionData)

                    End If
                Catch ex As Exception
                    MelneRia.Utility.MyError(ex, True)
                Finally
                    ' Protection is restored whether or not the insertion succeeded.
                    frmSetManager.ProtectWorkBooks()
                End Try
            End If

        Catch ex As Exception
            MelneRia.Utility.MyError(ex, True)
            Exit Sub

        End Try

    End Sub


    Private Class RemoveArticlesData
        Public Range As SpreadsheetGear.IRange

    End Class
    ''' <summary>
    ''' Dispatches on the type of the stored action object and returns False for any type it does
    ''' not know.
    ''' </summary>
    Protected Overrides Function PerformAction(obj As Object) As Boolean

        If (TypeOf obj Is AdaptNrFieldsData) Then
            Dim data As AdaptNrFieldsData = obj

            BeforeUndoRedo(data)

            wbView2.ActiveWorkbook.Names("QDV_System_NrFields").RefersTo = "=" & data.NrOfFields

            frmSetManager.AdaptToNrFields()

            AfterUndoRedo(data)

            Return True

        ElseIf (TypeOf obj Is AddArticlesOrGroupsToGroupData) Then
            Dim data As AddArticlesOrGroupsToGroupData = obj
            BeforeUndoRedo(data)
            'next statment is redoing, so alsoundo = false
            AddArticlesOrGroupsToGroup(data.RowIDInGroup, data.ArticlesImage, data.RowToInsert, False)
            AfterUndoRedo(data)
            Return True
        ElseIf (TypeOf obj Is RemoveArticlesData) Then
            Dim data As RemoveArticlesData = obj
            BeforeUndoRedo(data)
            data.Range.EntireRow.Delete()
            ' MaxRow2 shrinks by the number of deleted rows, mirroring the increase made during
            ' insertion.
            frmSetManager.MaxRow2 -= data.Range.RowCount
            AfterUndoRedo(data)
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Re-protects the workbooks that BeforeUndoRedo unprotected, restores the tab and selection
    ''' for spreadsheet commands, and recomputes MaxRow2; for example, a used range of 25 rows gives
    ''' 24.
    ''' </summary>
    Protected Overrides Sub AfterUndoRedo(data As Object)
        frmSetManager.AdaptDisplayReference()
        frmSetManager.ProtectWorkBooks()

        If TypeOf data Is MelneRia.clUndoBase2.ExcelCommandData Then
            Dim data2 As MelneRia.clUndoBase2.ExcelCommandData = data
            wbView2.ActiveTabIndex = data2.Range.Worksheet.Index
            wbView2.RangeSelection = data2.Range
        Else
            wbView2.ActiveTabIndex = 0
        End If
        frmSetManager.MaxRow2 = wbView2.ActiveWorkbook.Worksheets(0).UsedRange.RowCount - 1

    End Sub

    Protected Overrides Sub BeforeUndoRedo(data As Object)

        ' Unprotects first so the replayed action can change locked cells.
        frmSetManager.UnprotectWorkbooks()

    End Sub
End Class
