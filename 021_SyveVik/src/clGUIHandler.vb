' Routes ribbon commands and the main form's zoom event to whichever article manager MDI child is
' currently active. Initialize stores the API and main form, then subscribes every handler once.
' Each handler runs only while the active MDI child is a frmArticleManager, and otherwise does
' nothing. The toggle (DataChanged) handlers and the cell handlers share the
' MDIChildHandler.AdaptRibbonBusy flag. That flag stops them from acting on ribbon changes raised
' while the ribbon is being adapted, including the changes these handlers cause themselves. Most
' handlers pass exceptions to MyError(ex, True) so a failed command does not escape into the
' ribbon's event dispatch.
Imports Elegant.Ui
Imports Microsoft.VisualBasic.PowerPacks
Imports LorsaTro.Data
Imports MelneRia
Imports LorsaTro.Common

''' <summary>
''' Holds only shared state, so there is one routing layer per process, serving whichever MDI child
''' is active when a command fires.
''' </summary>
Public Class clGUIHandler

    ''' <summary>
    ''' Holds the API instance given to the first Initialize call; later calls leave it unchanged.
    ''' </summary>
    Private Shared MyAPI As QDAPI.Common
    ''' <summary>
    ''' Guards Initialize so the handlers are attached at most once; without it, a second call would
    ''' subscribe each handler again and every command would run twice.
    ''' </summary>
    Private Shared _initialized As Boolean

    ''' <summary>
    ''' Must run before any ribbon command can fire, because every handler reads Mainform. Only the
    ''' arguments of the first call take effect; later calls return without doing anything.
    ''' </summary>
    Public Shared Sub Initialize(API As QDAPI.Common, MyMainform As Elegant.Ui.MainForm)

        If Not _initialized Then

            MyAPI = API
            ' Every handler reaches the active child through this form, and the zoom subscription
            ' below is made on it.
            Mainform = MyMainform

            ' InsertNewArticle_Executed takes no parameters; Visual Basic's relaxed delegate
            ' conversion lets a parameterless method be attached to an event that passes sender
            ' and arguments.
            AddHandler ApplicationCommands.InsertNewArticle.Executed, AddressOf InsertNewArticle_Executed
            AddHandler ApplicationCommands.DeleteSelectedArticle.Executed, AddressOf DeleteSelectedArticle_Executed

            ' DataChanged subscriptions are for toggle-style commands whose Data carries the new
            ' Boolean state; Executed subscriptions are for plain buttons.
            AddHandler ApplicationCommands.IdentifyReferenceOnly.DataChanged, AddressOf IdentifyReferenceOnly_DataChanged
            AddHandler ApplicationCommands.AddFields.Executed, AddressOf AddFields_Executed
            AddHandler ApplicationCommands.ExportAccordingToFilter.Executed, AddressOf ExportAccordingToFilter_Executed
            AddHandler ApplicationCommands.Test.DataChanged, AddressOf Test_DataChanged
            AddHandler ApplicationCommands.EditTree.Executed, AddressOf EditTree_Executed
            AddHandler ApplicationCommands.UseExternalRebates.DataChanged, AddressOf UseExternalRebates_DataChanged
            AddHandler ApplicationCommands.QueryForeignProgram.DataChanged, AddressOf QueryForeignProgram_DataChanged
            AddHandler ApplicationCommands.CentralizedStorage.DataChanged, AddressOf CentralizedStorage_DataChanged
            AddHandler ApplicationCommands.ManageArticleDatabase.DataChanged, AddressOf ManageArticleDatabase_DataChanged

            ' Both mapping toggles call a setter on the form and then re-read the resulting
            ' property, so the ribbon shows what the form actually kept.
            AddHandler ApplicationCommands.MapNegotiationOnMaterial.DataChanged, AddressOf MapNegotiationOnMaterial_DataChanged
            AddHandler ApplicationCommands.MapEfficiencyOnWorkforce.DataChanged, AddressOf MapEfficiencyOnWorkforce_DataChanged

            '---------------------- GRID FOR DB -----------------------------------------
            AddHandler ApplicationCommands.AddColumns.Executed, AddressOf AddColumns_Executed
            AddHandler ApplicationCommands.AddSetOfFields.Executed, AddressOf AddSetOfFields_Executed
            AddHandler ApplicationCommands.PasteColumn.Executed, AddressOf PasteColumn_Executed
            AddHandler ApplicationCommands.DeleteSelectedColumns.Executed, AddressOf DeleteSelectedColumns_Executed
            AddHandler ApplicationCommands.CutSelectedColumns.Executed, AddressOf CutSelectedColumns_Executed
            AddHandler ApplicationCommands.MoveSelectedColumnRight.Executed, AddressOf MoveSelectedColumnRight_Executed
            AddHandler ApplicationCommands.MoveSelectedColumnLeft.Executed, AddressOf MoveSelectedColumnLeft_Executed
            AddHandler ApplicationCommands.DefaultLayout.Executed, AddressOf DefaultLayout_Executed
            AddHandler ApplicationCommands.DefaultColumnTitles.Executed, AddressOf DefaultColumnTitles_Executed
            AddHandler ApplicationCommands.FieldsManager.Executed, AddressOf FieldsManager_Executed
            ' FieldsManager and SetFieldsManager share one handler, and AddFields also opens the
            ' same field manager, so all three commands behave identically.
            AddHandler ApplicationCommands.SetFieldsManager.Executed, AddressOf FieldsManager_Executed

            AddHandler ApplicationCommands.RequestEditor.Executed, AddressOf RequestEditor_Executed
            AddHandler ApplicationCommands.ExecuteRequest.Executed, AddressOf ExecuteRequest_Executed

            ' CreateWorkbook is routed to the in-row workbook handler. Because that handler also
            ' checks CreateInRowWorkbook.Enabled, CreateWorkbook does nothing while the
            ' CreateInRowWorkbook command is disabled.
            AddHandler ApplicationCommands.CreateWorkbook.Executed, AddressOf CreateInRowWorkbook_Executed

            AddHandler ApplicationCommands.CreateInRowWorkbook.Executed, AddressOf CreateInRowWorkbook_Executed
            AddHandler ApplicationCommands.EditInRowWorkbook.Executed, AddressOf EditInRowWorkbook_Executed
            AddHandler ApplicationCommands.DeleteInRowWorkbook.Executed, AddressOf DeleteInRowWorkbook_Executed

            AddHandler ApplicationCommands.CreateInRowDocument.Executed, AddressOf CreateInRowDocument_Executed
            AddHandler ApplicationCommands.EditInRowDocument.Executed, AddressOf EditInRowDocument_Executed
            AddHandler ApplicationCommands.DeleteInRowDocument.Executed, AddressOf DeleteInRowDocument_Executed
            AddHandler ApplicationCommands.ImportInRowDocument.Executed, AddressOf ImportInRowDocument_Executed
            AddHandler ApplicationCommands.ExportInRowDocument.Executed, AddressOf ExportInRowDocument_Executed

            AddHandler ApplicationCommands.ReImportFromWord.Executed, AddressOf ReImportFromWord_Executed

            '------------------------ GRID FOR WORKBOOK -----------------------------------------
            AddHandler ApplicationCommands.CutCells.Executed, AddressOf CutCells_Executed
            AddHandler ApplicationCommands.CopyCells.Executed, AddressOf CopyCells_Executed
            AddHandler ApplicationCommands.PasteCells.Executed, AddressOf PasteCells_Executed
            AddHandler ApplicationCommands.ClearCellsContent.Executed, AddressOf ClearCellsContent_Executed
            ' Unlike the other subscriptions, this one listens to an event of the main form rather
            ' than to a ribbon command, and it receives the new zoom value directly.
            AddHandler Mainform.ZoomFactorChanged, AddressOf ZoomFactor_Changed
            AddHandler ApplicationCommands.FormatCells.Executed, AddressOf FormatCells_Executed

            ' Set only after all subscriptions are made, so the guard records that the full set
            ' has been attached.
            _initialized = True
        End If
    End Sub

    ''' <summary>
    ''' Parameterless handler; it forwards to the form's InsertNewArticle. No exception handling is
    ''' done here.
    ''' </summary>
    Private Shared Sub InsertNewArticle_Executed()
        If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
            CType(Mainform.ActiveMdiChild, frmArticleManager).InsertNewArticle()
        End If
    End Sub

    ''' <summary>
    ''' No exception handling is done here, so a failure in DeleteSelectedArticle propagates to the
    ''' caller of the Executed event.
    ''' </summary>
    Private Shared Sub DeleteSelectedArticle_Executed(sender As Object, e As CommandExecutedEventArgs)
        If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
            CType(Mainform.ActiveMdiChild, frmArticleManager).DeleteSelectedArticle()
        End If
    End Sub

    ''' <summary>
    ''' Applies the QueryForeignProgram toggle to the active form, then sets the ribbon button from
    ''' the value the form now reports.
    ''' </summary>
    Private Shared Sub QueryForeignProgram_DataChanged(sender As Object, e As CommandDataEventArgs)
        ' Ignores changes that arrive while the ribbon is being adapted to a form; otherwise
        ' setting the button from code would write that state straight back into the form.
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
            With CType(Mainform.ActiveMdiChild, frmArticleManager)
                ' Raised before the form and button are changed, so the DataChanged event raised
                ' by ToggleButtonQueryForeign is swallowed by the check above instead of
                ' re-entering this handler.
                MDIChildHandler.AdaptRibbonBusy = True
                .QueryForeignProgram = CBool(e.Command.Data)
                ' Reads the property back rather than reusing e.Command.Data, so the button
                ' reflects the form's actual state if the form changes or rejects the value.
                Mainform.ToggleButtonQueryForeign(.QueryForeignProgram)
                MDIChildHandler.AdaptRibbonBusy = False
            End With
        End If
    End Sub

    ''' <summary>
    ''' Applies the CentralizedStorage toggle, syncs the ribbon button and then shows an information
    ''' message that matches the resulting state.
    ''' </summary>
    Private Shared Sub CentralizedStorage_DataChanged(sender As Object, e As CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
            With CType(Mainform.ActiveMdiChild, frmArticleManager)
                MDIChildHandler.AdaptRibbonBusy = True
                .CentralizedStorage = CBool(e.Command.Data)
                Mainform.SetToggleButtonCentralizedStorage(.CentralizedStorage)
                ' Branches on the value read back from the form rather than on the requested one.
                ' The message therefore describes the state actually in effect.
                If .CentralizedStorage Then
                    QDAPI.Common.MsgBox(My.Resources.Resources.CentralizedStorageYes, MsgBoxStyle.Information, My.Resources.Resources.General_Information, 0)
                Else
                    QDAPI.Common.MsgBox(My.Resources.Resources.CentralizedStorageNo, MsgBoxStyle.Information, My.Resources.Resources.General_Information, 0)
                End If
                MDIChildHandler.AdaptRibbonBusy = False
            End With
        End If
    End Sub

    ''' <summary>
    ''' Forwards the ManageArticleDatabase toggle only for forms opened by the manager. For other
    ''' forms the ribbon change is not applied, and this handler does not reset the button.
    ''' </summary>
    Private Shared Sub ManageArticleDatabase_DataChanged(sender As Object, e As CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
            With CType(Mainform.ActiveMdiChild, frmArticleManager)
                MDIChildHandler.AdaptRibbonBusy = True
                Try
                    If .IsOpenedByManager Then
                        .ManageArticleDatabase = CBool(e.Command.Data)
                    End If
                Finally
                    ' Runs in a Finally block, so the busy flag is cleared even if setting
                    ' ManageArticleDatabase throws. Later ribbon events are then not ignored
                    ' forever.
                    MDIChildHandler.AdaptRibbonBusy = False
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Sets UseExternalRebates on the form and reads it back to learn whether the form accepted the
    ''' change.
    ''' </summary>
    Private Shared Sub UseExternalRebates_DataChanged(sender As Object, e As CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
            With CType(Mainform.ActiveMdiChild, frmArticleManager)
                MDIChildHandler.AdaptRibbonBusy = True
                .UseExternalRebates = CBool(e.Command.Data)
                ' Keeps the value the form holds after assignment; it can differ from the
                ' requested one.
                Dim UseExternalRebates As Boolean = .UseExternalRebates
                ' The confirmation appears only when the form kept the requested value. For
                ' example, if True is requested and the form stays False, no message is shown and
                ' the ribbon is set back to False below.
                If UseExternalRebates = CBool(e.Command.Data) Then
                    Elegant.Ui.MessageBox.Show(String.Format(If(UseExternalRebates, My.Resources.UseExternalRebatesConfirmation, My.Resources.DoNotUseExternalRebasesConfirmation), .QdvDbInfo.QdvDbPath.ShortName), My.Resources.Resources.General_Information, Elegant.Ui.MessageBoxButtons.OK, Elegant.Ui.MessageBoxIcon.Information)
                End If
                ' Syncs the ribbon to the form's real state in both the accepted and the refused
                ' case.
                Mainform.ToggleUseExternalRebates(UseExternalRebates)
                MDIChildHandler.AdaptRibbonBusy = False
            End With
        End If
    End Sub

    ''' <summary>
    ''' Applies the IdentifyReferenceOnly toggle and mirrors the form's resulting value on its
    ''' ribbon button, following the same busy-flag pattern as the other toggles.
    ''' </summary>
    Private Shared Sub IdentifyReferenceOnly_DataChanged(sender As Object, e As CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
            With CType(Mainform.ActiveMdiChild, frmArticleManager)
                MDIChildHandler.AdaptRibbonBusy = True
                .IdentifyReferenceOnly = CBool(e.Command.Data)
                Mainform.ToggleButtonArtMgrIdent(.IdentifyReferenceOnly)
                MDIChildHandler.AdaptRibbonBusy = False
            End With
        End If
    End Sub

    ''' <summary>
    ''' Uses the form's setter and then mirrors the resulting MapNegotiationOnMaterial property on
    ''' the ribbon. The whole sequence is wrapped so that failures are reported.
    ''' </summary>
    Private Shared Sub MapNegotiationOnMaterial_DataChanged(sender As Object, e As CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                With CType(Mainform.ActiveMdiChild, frmArticleManager)
                    MDIChildHandler.AdaptRibbonBusy = True
                    ' Goes through a setter method rather than a property assignment; the ribbon
                    ' is then updated from the property, so any adjustment made by the setter
                    ' shows up.
                    .SetMapNegotiationOnMaterial(CBool(e.Command.Data))
                    Mainform.ToggleMapNegotiationOnMaterial(.MapNegotiationOnMaterial)
                End With
            End If
        Catch ex As Exception
            ' Reports the failure through MyError with True; the ribbon is not resynced in this
            ' case.
            MyError(ex, True)
        Finally
            ' Always clears the busy flag, including when the busy check at the top is passed but
            ' the active child is not an article manager.
            MDIChildHandler.AdaptRibbonBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the material mapping: setter on the form, ribbon synced from the resulting
    ''' MapEfficiencyOnWorkforce, errors reported, and the flag cleared in Finally.
    ''' </summary>
    Private Shared Sub MapEfficiencyOnWorkforce_DataChanged(sender As Object, e As CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                With CType(Mainform.ActiveMdiChild, frmArticleManager)
                    MDIChildHandler.AdaptRibbonBusy = True
                    .SetMapEfficiencyOnWorkforce(CBool(e.Command.Data))
                    Mainform.ToggleMapEfficiencyOnWorkforce(.MapEfficiencyOnWorkforce)
                End With
            End If
        Catch ex As Exception
            MyError(ex, True)
        Finally
            MDIChildHandler.AdaptRibbonBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Opens the same field manager dialog as the FieldsManager commands.
    ''' </summary>
    Private Shared Sub AddFields_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).DisplayFieldManager()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Exports articles using the FilteredDB export type, which selects the filter-based export on
    ''' the form.
    ''' </summary>
    Private Shared Sub ExportAccordingToFilter_Executed(sender As Object, e As CommandExecutedEventArgs)
        If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
            CType(Mainform.ActiveMdiChild, frmArticleManager).ExportArticles(EExportType.FilteredDB)
        End If
    End Sub

    ''' <summary>
    ''' Does not check AdaptRibbonBusy beyond the early exit and does not read e.Command.Data. Any
    ''' change of this toggle switches the form to the list view.
    ''' </summary>
    Private Shared Sub Test_DataChanged(sender As Object, e As CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
            CType(Mainform.ActiveMdiChild, frmArticleManager).SetArticlesView(ViewMode.List)
        End If
    End Sub

    ''' <summary>
    ''' No Try block here, so exceptions from EditTree are not routed to MyError.
    ''' </summary>
    Private Shared Sub EditTree_Executed(sender As Object, e As CommandExecutedEventArgs)
        If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
            CType(Mainform.ActiveMdiChild, frmArticleManager).EditTree()
        End If
    End Sub

    ''' <summary>
    ''' The column handlers that follow share one shape: a type check on the active child, one
    ''' forwarded call, and errors reported through MyError(ex, True).
    ''' </summary>
    Private Shared Sub AddColumns_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).InsertColumns()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub AddSetOfFields_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).InsertSetOfFields()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub PasteColumn_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).PasteColumns()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub DeleteSelectedColumns_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).RemoveColumn()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub CutSelectedColumns_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).CutColumn()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub MoveSelectedColumnRight_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).MoveColumnRight()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub MoveSelectedColumnLeft_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).MoveColumnLeft()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub DefaultLayout_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).DefaultColumns()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub DefaultColumnTitles_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).DefaultColumnTitles()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by FieldsManager and SetFieldsManager.
    ''' </summary>
    Private Shared Sub FieldsManager_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).DisplayFieldManager()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles both CreateInRowWorkbook and CreateWorkbook.
    ''' </summary>
    Private Shared Sub CreateInRowWorkbook_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            ' The extra Enabled check blocks creation while the ribbon has this command disabled,
            ' even when it is reached through the other command bound to this handler.
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager _
                    AndAlso ApplicationCommands.CreateInRowWorkbook.Enabled Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).CreateInRowWorkbook()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub EditInRowWorkbook_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).EditInRowWorkbook()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub DeleteInRowWorkbook_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).DeleteInRowWorkbook()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub CreateInRowDocument_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).CreateInRowDocument()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub EditInRowDocument_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).EditInRowDocument()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub DeleteInRowDocument_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).DeleteInRowDocument()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub ImportInRowDocument_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).ImportInRowDocument()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub ExportInRowDocument_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).ExportInRowDocument()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Expects the command to carry at least two arguments. Both are converted to strings and
    ''' passed in order to ReImportDocument; a missing argument throws and is reported by MyError.
    ''' </summary>
    Private Shared Sub ReImportFromWord_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                ' CStr of a Nothing argument gives an empty string rather than throwing, so the
                ' form may receive empty paths.
                CType(Mainform.ActiveMdiChild, frmArticleManager).ReImportDocument(CStr(e.Argument(0)), CStr(e.Argument(1)))
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' The cell handlers act only on the form's own grid. When the active form hosts an embedded
    ''' workbook, the command is left alone.
    ''' </summary>
    Private Shared Sub CutCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            ' The busy check sits inside the Try here, unlike in the toggle handlers; leaving
            ' through Exit Sub is unaffected.
            If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                Dim workingForm As frmArticleManager = CType(Mainform.ActiveMdiChild, frmArticleManager)
                ' Skips forms whose IsEmbeddedWorkbook is True, so the command does not act on the
                ' form's grid in that case.
                If Not workingForm.IsEmbeddedWorkbook Then
                    workingForm.CutCells()
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selection from the active form's grid, subject to the same busy and
    ''' embedded-workbook checks as cut.
    ''' </summary>
    Private Shared Sub CopyCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                Dim workingForm As frmArticleManager = CType(Mainform.ActiveMdiChild, frmArticleManager)
                If Not workingForm.IsEmbeddedWorkbook Then
                    ' Passes False to CopyCells; ClearAll below is also called with False.
                    workingForm.CopyCells(False)
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Shared Sub PasteCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                Dim workingForm As frmArticleManager = CType(Mainform.ActiveMdiChild, frmArticleManager)
                If Not workingForm.IsEmbeddedWorkbook Then
                    workingForm.PasteCells()
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clears cell content through the form's ClearAll, with the same busy and embedded-workbook
    ''' checks as the other cell commands.
    ''' </summary>
    Private Shared Sub ClearCellsContent_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                Dim workingForm As frmArticleManager = CType(Mainform.ActiveMdiChild, frmArticleManager)
                If Not workingForm.IsEmbeddedWorkbook Then
                    workingForm.ClearAll(False)
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the main form's ZoomFactorChanged event. The second parameter is the new zoom value,
    ''' which is pushed to the active article manager.
    ''' </summary>
    Private Shared Sub ZoomFactor_Changed(sender As Object, Zoomfactor As Integer)
        Try
            If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                Dim workingForm As frmArticleManager = CType(Mainform.ActiveMdiChild, frmArticleManager)
                If Not workingForm.IsEmbeddedWorkbook Then
                    ' Copies the zoom to the form only when it is not hosting an embedded
                    ' workbook, so that form's zoom stays as it was.
                    workingForm.ZoomFactor = Zoomfactor
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens cell formatting on the form's grid under the same busy and embedded-workbook checks as
    ''' the other cell commands.
    ''' </summary>
    Private Shared Sub FormatCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                Dim workingForm As frmArticleManager = CType(Mainform.ActiveMdiChild, frmArticleManager)
                If Not workingForm.IsEmbeddedWorkbook Then
                    workingForm.FormatCells()
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' RequestEditor and ExecuteRequest both open the request editor; only the Boolean differs,
    ''' False here and True for ExecuteRequest.
    ''' </summary>
    Private Shared Sub RequestEditor_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).OpenRequestEditor(False)
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless like InsertNewArticle_Executed, and attached through relaxed delegate
    ''' conversion; it calls OpenRequestEditor with True.
    ''' </summary>
    Private Shared Sub ExecuteRequest_Executed()
        Try
            If Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmArticleManager Then
                CType(Mainform.ActiveMdiChild, frmArticleManager).OpenRequestEditor(True)
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

End Class
