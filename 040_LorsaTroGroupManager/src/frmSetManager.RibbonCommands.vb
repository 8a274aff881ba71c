' Connects the ribbon's commands to this set-manager form and carries out the ones that act on the
' form's workbooks and group database. InitializeEventTables fills two tables that map each
' Command to its Executed or DataChanged delegate. SubscribeCommandsEvents then attaches every
' entry, and UnSubscribeCommandsEvents later detaches the same entries, so the tables must be
' built before either runs. Most handlers pass straight to form methods. DetailCopyArticles writes
' incoming articles into wbView2 inside one undo transaction. AdaptRibbon updates the ribbon with
' the shared MDIChildHandler.AdaptRibbonBusy flag raised, and the DataChanged handlers check that
' flag so they skip events the update itself fires.
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.ComponentModel
Imports LorsaTro.Common
Imports Ixdaza.EditorConnector
Imports Elegant.Ui
Imports QDVUserAPI.BasicUserAPI
Imports Ixdaza.Macro
Imports System.Runtime.InteropServices
Imports QDAPI.Common

Partial Public Class frmSetManager
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IMultipleSets, MelneRia.IEditColumns, QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Rebuilds both command tables from empty, so calling it again gives the same entries rather
    ''' than adding to old ones. Each table maps one Command to one delegate, and the subscribe and
    ''' unsubscribe routines walk these tables, so a command left out here never reaches its
    ''' handler.
    ''' </summary>
    Private Sub InitializeEventTables()
        ExecuteHandlers.Clear()
        DataChangedHandlers.Clear()

        ' Save and SaveAs both run StoreWorkbook, and SaveAs follows it with SaveAs.
        ExecuteHandlers.Add(ApplicationCommands.Save, New Elegant.Ui.CommandExecutedEventHandler(AddressOf Save_Executed))
        ExecuteHandlers.Add(ApplicationCommands.SaveAs, New Elegant.Ui.CommandExecutedEventHandler(AddressOf SaveAs_Executed))
        ExecuteHandlers.Add(ApplicationCommands.Close, New Elegant.Ui.CommandExecutedEventHandler(AddressOf Close_Executed))

        ' CreateWorkbook and CreateInRowWorkbook share one handler, and that handler checks only
        ' CreateInRowWorkbook.Enabled, whichever of the two commands fired.
        ExecuteHandlers.Add(ApplicationCommands.CreateWorkbook, New Elegant.Ui.CommandExecutedEventHandler(AddressOf CreateInRowWorkbook_Executed))
        ExecuteHandlers.Add(ApplicationCommands.CreateInRowWorkbook, New Elegant.Ui.CommandExecutedEventHandler(AddressOf CreateInRowWorkbook_Executed))
        ExecuteHandlers.Add(ApplicationCommands.EditInRowWorkbook, New Elegant.Ui.CommandExecutedEventHandler(AddressOf EditInRowWorkbook_Executed))
        ExecuteHandlers.Add(ApplicationCommands.DeleteInRowWorkbook, New Elegant.Ui.CommandExecutedEventHandler(AddressOf DeleteInRowWorkbook_Executed))
        ExecuteHandlers.Add(ApplicationCommands.CreateInRowDocument, New Elegant.Ui.CommandExecutedEventHandler(AddressOf CreateInRowDocument_Executed))
        ExecuteHandlers.Add(ApplicationCommands.EditInRowDocument, New Elegant.Ui.CommandExecutedEventHandler(AddressOf EditInRowDocument_Executed))
        ExecuteHandlers.Add(ApplicationCommands.DeleteInRowDocument, New Elegant.Ui.CommandExecutedEventHandler(AddressOf DeleteInRowDocument_Executed))
        ExecuteHandlers.Add(ApplicationCommands.ImportInRowDocument, New Elegant.Ui.CommandExecutedEventHandler(AddressOf ImportInRowDocument_Executed))

        ExecuteHandlers.Add(ApplicationCommands.ExportInRowDocument, New Elegant.Ui.CommandExecutedEventHandler(AddressOf ExportInRowDocument_Executed))
        ExecuteHandlers.Add(ApplicationCommands.ReImportFromWord, New Elegant.Ui.CommandExecutedEventHandler(AddressOf ReImportFromWord_Executed))

        ExecuteHandlers.Add(ApplicationCommands.OpenAllDatabases, New Elegant.Ui.CommandExecutedEventHandler(AddressOf OpenAllDatabases_Executed))
        ExecuteHandlers.Add(ApplicationCommands.OpenSourceOfRow, New Elegant.Ui.CommandExecutedEventHandler(AddressOf OpenSourceOfRow_Executed))
        ExecuteHandlers.Add(ApplicationCommands.UpdateOverTheWeb, New Elegant.Ui.CommandExecutedEventHandler(AddressOf UpdateOverTheWeb_Executed))
        ExecuteHandlers.Add(ApplicationCommands.SetRemoteSite, New Elegant.Ui.CommandExecutedEventHandler(AddressOf SetRemoteSite_Executed))
        ExecuteHandlers.Add(ApplicationCommands.OpenDiscountsList, New Elegant.Ui.CommandExecutedEventHandler(AddressOf OpenDiscountsList_Executed))
        ExecuteHandlers.Add(ApplicationCommands.SetRebatesContext, New Elegant.Ui.CommandExecutedEventHandler(AddressOf SetRebatesContext_Executed))

        ExecuteHandlers.Add(ApplicationCommands.RecordArticles, New Elegant.Ui.CommandExecutedEventHandler(AddressOf RecordArticles_Executed))
        ExecuteHandlers.Add(ApplicationCommands.UpdateArticles, New Elegant.Ui.CommandExecutedEventHandler(AddressOf UpdateArticles_Executed))
        ExecuteHandlers.Add(ApplicationCommands.UpdateRows, New Elegant.Ui.CommandExecutedEventHandler(AddressOf UpdateRows_Executed))
        ExecuteHandlers.Add(ApplicationCommands.RecordSet, New Elegant.Ui.CommandExecutedEventHandler(AddressOf RecordSet_Executed))
        ExecuteHandlers.Add(ApplicationCommands.UpdateSet, New Elegant.Ui.CommandExecutedEventHandler(AddressOf UpdateSet_Executed))

        ExecuteHandlers.Add(ApplicationCommands.InsertReference, New Elegant.Ui.CommandExecutedEventHandler(AddressOf InsertReference_Executed))
        ExecuteHandlers.Add(ApplicationCommands.InsertReferenceFromEstimate, New Elegant.Ui.CommandExecutedEventHandler(AddressOf InsertReferenceFromEstimate_Executed))

        ExecuteHandlers.Add(ApplicationCommands.InsertReferenceUsingAPrefix, New Elegant.Ui.CommandExecutedEventHandler(AddressOf InsertReferenceUsingAPrefix_Executed))

        ExecuteHandlers.Add(ApplicationCommands.WriteVariable, New Elegant.Ui.CommandExecutedEventHandler(AddressOf WriteVariable_Executed))

        ExecuteHandlers.Add(ApplicationCommands.OpenQDVMacro, New Elegant.Ui.CommandExecutedEventHandler(AddressOf OpenQDVMacro_Executed))
        ExecuteHandlers.Add(ApplicationCommands.RunMacro, New Elegant.Ui.CommandExecutedEventHandler(AddressOf RunMacro_Executed))
        ' The set database events command is routed to EventsManagement_Executed, which opens the
        ' events list through OpenEvents.
        ExecuteHandlers.Add(ApplicationCommands.OpenSetDatabaseEvents, New Elegant.Ui.CommandExecutedEventHandler(AddressOf EventsManagement_Executed))
        ExecuteHandlers.Add(ApplicationCommands.SeekSet, New Elegant.Ui.CommandExecutedEventHandler(AddressOf SeekSet_Executed))
        ExecuteHandlers.Add(ApplicationCommands.InsertNewSet, New Elegant.Ui.CommandExecutedEventHandler(AddressOf InsertNewSet_Executed))
        ExecuteHandlers.Add(ApplicationCommands.CloneSet, New Elegant.Ui.CommandExecutedEventHandler(AddressOf CloneSet_Executed))
        ExecuteHandlers.Add(ApplicationCommands.DeleteSelectedSet, New Elegant.Ui.CommandExecutedEventHandler(AddressOf DeleteSelectedSet_Executed))
        ExecuteHandlers.Add(ApplicationCommands.EditTree, New Elegant.Ui.CommandExecutedEventHandler(AddressOf EditTree_Executed))

        ' Test is wired to DataChanged rather than Executed, because its handler reacts to the
        ' command's data value changing.
        DataChangedHandlers.Add(ApplicationCommands.Test, New Elegant.Ui.CommandDataEventHandler(AddressOf Test_DataChanged))

        ExecuteHandlers.Add(ApplicationCommands.AddFields, New Elegant.Ui.CommandExecutedEventHandler(AddressOf AddFields_Executed))
        ExecuteHandlers.Add(ApplicationCommands.DeleteSelectedArticle, New Elegant.Ui.CommandExecutedEventHandler(AddressOf DeleteSelectedArticle_Executed))
        ExecuteHandlers.Add(ApplicationCommands.InsertVirtualArticle, New Elegant.Ui.CommandExecutedEventHandler(AddressOf InsertVirtualArticle_Executed))
        ExecuteHandlers.Add(ApplicationCommands.OpenArticleSource, New Elegant.Ui.CommandExecutedEventHandler(AddressOf OpenArticleSource_Executed))
        ExecuteHandlers.Add(ApplicationCommands.CreateTestSetDbase, New Elegant.Ui.CommandExecutedEventHandler(AddressOf CreateTestSetDbase_Executed))
        ' CentralizedStorage is also a DataChanged entry; its handler copies the command's data
        ' into GroupDB.
        DataChangedHandlers.Add(ApplicationCommands.CentralizedStorage, New Elegant.Ui.CommandDataEventHandler(AddressOf DataChangedHandlers_CentralizedStorage))
        ExecuteHandlers.Add(ApplicationCommands.HideLevels, New Elegant.Ui.CommandExecutedEventHandler(AddressOf HideLevels_Executed))
    End Sub

    Private Sub SubscribeCommandsEvents()

        ' Attaches the delegate stored in the table for each command. Events allow several
        ' subscribers, so a second call without an unsubscribe in between would attach every
        ' handler again and each command would run it twice.
        For Each m As Command In ExecuteHandlers.Keys
            AddHandler m.Executed, ExecuteHandlers.Item(m)
        Next
        For Each m As Command In DataChangedHandlers.Keys
            AddHandler m.DataChanged, DataChangedHandlers.Item(m)
        Next

        ' Two separate sources, clSetManagement.MyInsertGroups and
        ' SyveVik.clArticleManagement.DetailCopyTo, both route to DetailCopyArticles, so both use
        ' the same rules for inserting and replacing articles.
        AddHandler clSetManagement.MyInsertGroups, AddressOf DetailCopyArticles
        AddHandler SyveVik.clArticleManagement.DetailCopyTo, AddressOf DetailCopyArticles

    End Sub

    Private Sub UnSubscribeCommandsEvents()

        ' When the form has no MDI parent it returns before detaching anything, so the command
        ' handlers and both DetailCopyArticles subscriptions stay attached.
        If MdiParent Is Nothing Then Exit Sub

        For Each m As Command In ExecuteHandlers.Keys
            ' Detaches the same delegate objects that SubscribeCommandsEvents attached, taken from
            ' the same tables.
            RemoveHandler m.Executed, ExecuteHandlers.Item(m)
        Next
        For Each m As Command In DataChangedHandlers.Keys
            RemoveHandler m.DataChanged, DataChangedHandlers.Item(m)
        Next

        ' AddressOf makes a new delegate here, but .NET matches delegates by target and method
        ' when removing, so this undoes the AddHandler in SubscribeCommandsEvents.
        RemoveHandler clSetManagement.MyInsertGroups, AddressOf DetailCopyArticles
        RemoveHandler SyveVik.clArticleManagement.DetailCopyTo, AddressOf DetailCopyArticles

    End Sub

#Region "Set Commands"

    Private Sub InsertTask_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub InsertSubTask_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub DeleteTaskOrBranch_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub CopyTaskOrBranch_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub CutTaskOrBranch_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)



    End Sub

    Private Sub PasteTaskOrBranch_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub PasteTaskOrBranchSameLevel_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub PasteTaskOrBranchNextLevel_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub NumberEntireEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub NumberCurrentBranch_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub NumberingRules_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub ComputeCosts_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub ComputeAll_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub SetResetOption_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)


    End Sub

    Private Sub SetUnitTotal_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)


    End Sub

    Private Sub SetResetForced_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)


    End Sub

    Private Sub Breakdown_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub BreakdownEntireEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub BreakdownSelection_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

#End Region

#Region "External WorkBook Commands"

    Private Sub CreateInRowWorkbook_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        ' Checks the enabled state of CreateInRowWorkbook even when the call comes through
        ' CreateWorkbook, so a disabled in-row command also blocks the generic create command.
        If ApplicationCommands.CreateInRowWorkbook.Enabled Then
            CreateInRowWorkbook()
        End If

    End Sub

    Private Sub EditInRowWorkbook_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        EditInRowWorkbook("")

    End Sub

    Private Sub DeleteInRowWorkbook_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        DeleteInRowWorkbook()

    End Sub

    Private Sub CreateInRowDocument_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        CreateInRowDocument()

    End Sub

    Private Sub EditInRowDocument_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        EditInrowDocument()

    End Sub

    Private Sub DeleteInRowDocument_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        DeleteInrowDocument()

    End Sub

    Private Sub ImportInRowDocument_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        ImportInrowDocument()

    End Sub

    Private Sub ExportInRowDocument_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        ExportInrowDocument()

    End Sub

    Private Sub ReImportFromWord_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        Try
            ' The first two entries of the command argument are passed by position. Any exception
            ' is reported through MyError instead of reaching the ribbon's dispatch.
            ReImportDocument(e.Argument(0), e.Argument(1))
        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

#End Region

#Region "Find In Database Commands"

    Private Sub Save_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        StoreWorkbook()

    End Sub

    Private Sub SaveAs_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        ' The workbook is stored first, the same step Save performs, and only then does SaveAs
        ' run.
        StoreWorkbook()

        SaveAs()

    End Sub

    Private Sub Close_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        Me.Close()

    End Sub
    Private Sub OpenAllDatabases_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub OpenSourceOfRow_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


        ' Runs FindInDatabase through MenuAction with this form, while OpenArticleSource_Executed
        ' calls FindInDatabase directly without that wrapper.
        MenuAction(Me, AddressOf FindInDatabase)

    End Sub

#End Region

    Private Sub UpdateOverTheWeb_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub SetRemoteSite_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub OpenDiscountsList_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub SetRebatesContext_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

#Region "Articles Database"

    Private Sub RecordArticles_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub UpdateArticles_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub UpdateRows_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

#End Region

#Region "Sets Database"

    Private Sub RecordSet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub UpdateSet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

#End Region

    Private Sub InsertReference_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub InsertReferenceFromEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub InsertReferenceUsingAPrefix_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub NomenclaturesGroupBy_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)


    End Sub

    Private Sub NomenclaturesFilter_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)


    End Sub

    Private Sub Options_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub CreateTestEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub DeclareEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub ReindexEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub CompactEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        ' Shows a warning and does nothing more.
        MsgBox(My.Resources.Resources.MDI_Msg_OldFunctionality, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)

    End Sub

    Private Sub RepairEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub GetSettingsFromOtherEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub WriteVariable_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        WriteVariable()

    End Sub

    Private Sub SetCompensationRow_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub CreateStandardLink_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    Private Sub OpenQDVMacro_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        ' Opens the macro list with False; RunMacro_Executed calls the same method with True, and
        ' that Boolean alone separates the two commands.
        OpenListMacro(False)
    End Sub

    Private Sub RunMacro_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        OpenListMacro(True)

    End Sub

    Private Sub EventsManagement_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        OpenEvents()

    End Sub


    Private Sub SeekSet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        ' Shows a message and changes nothing.
        MsgBox("Not supported so far!", MsgBoxStyle.Exclamation, "")

    End Sub


    Private Sub InsertNewSet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        ' Adding, cloning and deleting a set each pass to a single form method, with no checks
        ' made here.
        CreateNewGroup()

    End Sub

    Private Sub CloneSet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        CloneGroup()

    End Sub


    Private Sub DeleteSelectedSet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        DeleteGroup()

    End Sub

    Private Sub EditTree_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        EditTree()

    End Sub

    Private Sub Test_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        ' While AdaptRibbon is updating the ribbon, data changes come from code and not from the
        ' user, so they are ignored here.
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub

        ' Continues only when the command's data converts to False. A True value returns at once,
        ' before the database check or any view switch.
        If e.Command.Data Then Exit Sub

        ' First of all test the currently associated database
        If CurrentDbase.path = 0 Then
            ' Reached when CurrentDbase.path is 0. The user is warned and the view is left
            ' unchanged.
            MsgBox(My.Resources.Resources.CannotTestThisDatabase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If

        ' Swaps between the standard and reduced views based on the last non-edit mode. Any other
        ' mode matches neither case and nothing happens.
        Select Case LastNonEditViewMode

            Case ViewMode.StandardView
                ReducedView()
            Case ViewMode.ReducedView
                StandardView()

        End Select

    End Sub

#Region "Articles Management"


    Private Sub AddFields_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        AddFields()

    End Sub


    Private Sub DeleteSelectedArticle_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        RemoveArticles()

    End Sub

    Private Sub InsertVirtualArticle_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        InsertVirtualArticles()

    End Sub
    Private Sub OpenArticleSource_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        FindInDatabase()

    End Sub

#End Region

    Private Sub CreateTestSetDbase_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        CreateGroupsForTest()

    End Sub

    Private Sub DataChangedHandlers_CentralizedStorage(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        ' Same guard as Test_DataChanged: while AdaptRibbon sets the ribbon's values, the setting
        ' is not written back into GroupDB.
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub

        ' The command's data is assigned to GroupDB.CentralizedStorage without any check, so
        ' whatever the ribbon holds becomes the database setting.
        GroupDB.CentralizedStorage = e.Command.Data

    End Sub
    Private Sub HideLevels_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim frm As frmHideLevels

        ' The dialog is built around the form's GroupDB and shown modally. A form opened with
        ' ShowDialog is not disposed when it closes, so Dispose is called once it returns.
        frm = New frmHideLevels(GroupDB)
        frm.ShowDialog()
        frm.Dispose()

    End Sub
    ''' <summary>
    ''' Places the articles in data into the group grid wbView2 at the current selection. With
    ''' Overwrite set it replaces the selected rows; otherwise it inserts after them. completed is
    ''' set to True only after the transaction commits. The checks that warn and return early leave
    ''' completed as the caller passed it in, and so does the exception path.
    ''' </summary>
    Public Sub DetailCopyArticles(sender As Object, data As QDAPI.ArticleDatabase.ArticlesImage, Overwrite As Boolean, ByRef completed As Boolean)

        Try

            ' A selection of several separate areas has no single start row or row count, so both
            ' the replace and insert paths refuse it.
            If wbView2.RangeSelection.AreaCount > 1 Then
                MsgBox(My.Resources.Resources.ReplacementIsNotPossible, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            End If

            If Overwrite Then
                ' Replacing needs a selection that starts on a row other than 0, so a selection at
                ' row 0 is refused.
                If wbView2.RangeSelection.Row = 0 Then
                    MsgBox(My.Resources.Resources.ReplacementOnlyWhenValidRows, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Exit Sub
                End If

                ' Focuses wbView2 and records it as LastFocusedWbView before the edit, which is
                ' the view AdaptRibbon uses when it picks the ribbon layout.
                wbView2.Select()
                wbView2.BringToFront()
                LastFocusedWbView = wbView2
                ConnectConnector()
                ' The transaction opens before the first change, so the replacement together with
                ' any extra removal or insertion is undone as one step.
                clundo.BeginTransaction(My.Resources.Resources.ReplaceArticles, Nothing, False)
                ' Fewer articles than selected rows: the first rows are replaced and the surplus
                ' is removed. With Row 10, RowCount 5 and 3 articles, rows 10 to 12 are replaced
                ' and delrows is 2.
                If data.Articles.Count < wbView2.RangeSelection.RowCount Then
                    ReplaceArticles(data, data.Articles.Count, wbView2.RangeSelection.Row)
                    Dim delrows As Integer = wbView2.RangeSelection.RowCount - data.Articles.Count
                    ' Selects the surplus rows as whole rows. With Row 10, RowCount 5 and delrows
                    ' 2 this is rows 13 to 14, since 10+5-2 = 13 and 10+5-1 = 14. RemoveArticles
                    ' then deletes the current selection.
                    wbView2.RangeSelection = wbView2.ActiveWorksheet.Cells(wbView2.RangeSelection.Row + wbView2.RangeSelection.RowCount - delrows, 0, wbView2.RangeSelection.Row + wbView2.RangeSelection.RowCount - 1, 0).EntireRow
                    RemoveArticles()
                ElseIf data.Articles.Count > wbView2.RangeSelection.RowCount Then
                    ' More articles than selected rows: every selected row is replaced, and the
                    ' articles left over are gathered to be inserted after them.
                    ReplaceArticles(data, wbView2.RangeSelection.RowCount, wbView2.RangeSelection.Row)
                    Dim LastImage As New QDAPI.ArticleDatabase.ArticlesImage

                    ' Copies the articles that found no row to replace, from index RowCount to the
                    ' end. With RowCount 3 and 5 articles, items 3 and 4 go into LastImage.
                    For i As Integer = wbView2.RangeSelection.RowCount To data.Articles.Count - 1

                        LastImage.Articles.Add(data.Articles.Item(i))
                    Next

                    ' With Row = 10 and RowCount = 3, the insert position is 13, just after the last
                    ' replaced row. The positional convention of AddArticlesOrGroupsToGroup decides where
                    ' the new rows land.
                    clundo.AddArticlesOrGroupsToGroup(CurrentGroupID, LastImage, wbView2.RangeSelection.Row + wbView2.RangeSelection.RowCount, True)
                Else
                    ' Equal counts: each selected row takes one article, and no row is added or
                    ' removed.
                    ReplaceArticles(data, data.Articles.Count, wbView2.RangeSelection.Row)
                End If

            Else

                wbView2.Select()
                wbView2.BringToFront()
                LastFocusedWbView = wbView2
                ConnectConnector()

                clundo.BeginTransaction(My.Resources.Resources.Undo_InsertArticles, Nothing, False)
                ' Inserts at the row after the selection's start row, so Row 7 gives position 8. A
                ' selection starting at row 0 uses position 2 instead.
                clundo.AddArticlesOrGroupsToGroup(CurrentGroupID, data, If(wbView2.RangeSelection.Row = 0, 2, wbView2.RangeSelection.Row + 1), True)
            End If
            ' Both branches end in this one commit. An exception at any earlier point skips it and
            ' lands in the rollback below.
            clundo.CommitTransaction(Nothing)

            completed = True
            ' Marks the form as having unsaved changes once the commit has succeeded.
            MustBeStored = True

        Catch ex As Exception
            ' Rolls back the open transaction so a partial replace or insert is not left in the
            ' grid, then reports the error.
            clundo.RollBackTransaction()
            MyError(ex, True)
        End Try
    End Sub
    Public Sub DetailInsertGroups(sender As frmSetManager, Groupimage As QDAPI.ArticleDatabase.ArticlesImage, Overwrite As Boolean, ByRef completed As Boolean)


    End Sub

    ''' <summary>
    ''' Asks the main form to enable or disable ribbon controls for the given range, cell and
    ''' context. AdaptRibbonBusy is raised for the whole call so DataChanged handlers ignore the
    ''' changes it causes. The earlier value is saved and put back in Finally rather than cleared,
    ''' so a call made while another update is running does not lower the flag early.
    ''' </summary>
    Friend Sub AdaptRibbon(ByVal CurrentRange As IRange, CellToCheck As IRange, ByVal context As Context, Optional DisableControls As List(Of String) = Nothing, Optional context2 As Context = Context.NoContext)

        Dim LastAdaptRibbon As Boolean = MDIChildHandler.AdaptRibbonBusy
        MDIChildHandler.AdaptRibbonBusy = True

        Try
            ' With no context, the document-level view kind is used and the method returns at
            ' once. The Finally block still restores the flag.
            If context = Context.NoContext Then
                myAPI.Mainform.EnableDisableControls(CurrentRange, CellToCheck, QDVView.LorsaTroGroupDocumentView, context, CurrentSettings, DisableControls, context2, "", True, 0, Nothing, "")
                Exit Sub
            End If

            Dim v As QDVView

            ' The view kind depends on which grid last had focus: wbView1 gives the article group
            ' view, and anything else gives the group items view.
            If LastFocusedWbView Is wbView1 Then
                v = QDVView.ArticleGroupView
            Else
                v = QDVView.GroupItems

            End If
            ' A shape selection in wbView2 overrides that choice with the external workbook view,
            ' even when wbView1 was the last focused grid.
            If wbView2.ShapeSelection IsNot Nothing Then
                v = QDVView.ExternalWorkbook
            End If

            myAPI.Mainform.EnableDisableControls(CurrentRange, CellToCheck, v, context, CurrentSettings, DisableControls, context2, "", True, 0, Nothing, "")
        Finally
            MDIChildHandler.AdaptRibbonBusy = LastAdaptRibbon
        End Try

    End Sub
    Friend Sub EnablePasteBranch(ByVal enable As Boolean, Optional checked As Boolean = False)

    End Sub

    Friend Sub EnableRenumber(ByVal enable As Boolean, Optional checked As Boolean = False)

    End Sub
    Friend Sub UndoAdaptRibbon()
        Dim undo As New List(Of Button)
        Dim redo As New List(Of Button)

        MainForm.FillUndoMenu(undo)
        MainForm.FillRedoMenu(redo)


    End Sub

    Friend Sub AdaptColorButtons()

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Releases the designer's components only on an explicit dispose; Finally makes sure
            ' the base form's Dispose runs even if that step throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
