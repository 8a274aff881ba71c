' Connects the spreadsheet GUI to a workbook embedded in an estimate, reusing the base
' clGuiConnector and routing selected actions to the clEmbeddedWorkbook helper. The constructor
' hands the base the estimate's API and the temporary file name XLTempEmbedded.xls.
' InitializeEventTables then adds handlers for the two global-variable commands. Sheet insert,
' rename and delete, name pasting, edit-mode toggling and Excel import each run the base behaviour
' where there is one, then notify or delegate to clEmbed.
Imports SpreadsheetGear

Public Class clGuiToEmbeddedConnector
    Inherits clGuiConnector
    Dim estimate As QDAPI.Estimate
    Dim clEmbed As clEmbeddedWorkbook

    Public Sub New(mainform As Elegant.Ui.MainForm, clEmbed As clEmbeddedWorkbook,
                   estimate As QDAPI.Estimate, wbview As MyWorkbookView, clUndo As clUndoBase2,
                    SetCurrentConnector As SetCurrentConnectorDelegate)
        MyBase.New(estimate.MyAPI, mainform, wbview, clUndo, "XLTempEmbedded.xls", True, SetCurrentConnector)
        Me.clEmbed = clEmbed
        Me.estimate = estimate
    End Sub

    Protected Overrides Sub InitializeEventTables()

        MyBase.InitializeEventTables()
        ' The view command opens frmGlobalVars with True and the edit command with False. Both do
        ' nothing when there is no estimate.
        ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ViewGlobalVariables,
                New Elegant.Ui.CommandExecutedEventHandler(AddressOf ViewGlobalVariables_Executed))
        ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.EditGlobalVariables, New Elegant.Ui.CommandExecutedEventHandler(AddressOf EditGlobalVariables_Executed))

    End Sub
    Protected Overridable Sub ViewGlobalVariables_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)


        If estimate IsNot Nothing Then
            With New frmGlobalVars(estimate, True)
                ' The form is disposed explicitly because a form shown with ShowDialog is not
                ' disposed when it closes.
                .ShowDialog()
                .Dispose()
            End With
        End If
    End Sub
    Protected Overridable Sub EditGlobalVariables_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)


        If estimate IsNot Nothing Then
            With New frmGlobalVars(estimate, False)
                .ShowDialog()
                .Dispose()
            End With
        End If
    End Sub
    Public Overrides Sub PasteNames(Optional Filters() As frmNameManager.namefilters = Nothing,
                       Optional globalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = Nothing,
                       Optional ExcludeReportNames As Boolean = False, Optional SetReferences() As String = Nothing _
                       , Optional AllowProgressStatement As Boolean = False)
        ' All arguments are ignored, and pasting is handled entirely by the embedded workbook
        ' helper.
        clEmbed.PasteName()
    End Sub
    Protected Overrides Sub ImportFromExcel(Filename As String, MessageBeforeImport As Boolean)
        ' After a successful import, the workbook is adapted first. Then every sheet is either
        ' protected with gridlines hidden or unprotected with gridlines shown, to match the
        ' current edit state.
        If ImportFromExcel2(Filename, MessageBeforeImport, True) Then
            clEmbed.AdaptWorkbookAfterImport(wbview.ActiveWorkbook)
            If wbview.EditEnabled Then
                For Each sheet As IWorksheet In wbview.ActiveWorkbook.Worksheets
                    sheet.Unprotect("")
                    sheet.WindowInfo.DisplayGridlines = True
                Next
            Else
                For Each sheet As IWorksheet In wbview.ActiveWorkbook.Worksheets
                    sheet.Protect("")
                    sheet.WindowInfo.DisplayGridlines = False
                Next
            End If
        End If
    End Sub
    Public Overrides Sub ManageNames(Optional Filters() As frmNameManager.namefilters = Nothing, Optional AlwaysAllowDeletion As Boolean = False, Optional AllowDeletionOfGlobalVarsIn As Boolean = False, Optional globalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = Nothing)
        ' The caller's filters are replaced by this fixed list. When an estimate exists, its
        ' global variables replace any that were passed in.
        Dim filters2() As frmNameManager.namefilters = New frmNameManager.namefilters() {frmNameManager.namefilters.All, frmNameManager.namefilters.MinutesIn, frmNameManager.namefilters.MinutesOut, frmNameManager.namefilters.GlobalVarsIn, frmNameManager.namefilters.ProjectIn, frmNameManager.namefilters.System, frmNameManager.namefilters.OverheadIn, frmNameManager.namefilters.UserDefined}
        If estimate Is Nothing Then
            MyBase.ManageNames(filters2, AlwaysAllowDeletion)
        Else
            MyBase.ManageNames(filters2, AlwaysAllowDeletion, , estimate.GetGlobalVariables(-1))
        End If
    End Sub

    Public Overrides Sub EditMode_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        ' Changes raised while the ribbon is being adapted are ignored, so refreshing the ribbon
        ' does not switch editing on or off.
        If MDIChildHandler.AdaptRibbonBusy Then Return
        If CType(e.Command.Data, Boolean) Then
            clEmbed.EnableEditing()

        Else
            clEmbed.DisableEditing()
        End If
    End Sub
    Public Overrides Sub InsertSheet()

        MyBase.InsertSheet()
        clEmbed.SheetsModified()
    End Sub
    Public Overrides Sub RenameSheet()

        MyBase.RenameSheet()
        clEmbed.SheetsModified()
    End Sub
    Public Overrides Function DeleteSheet() As Boolean
        ' SheetsModified runs only when the base actually deleted a sheet, whereas insert and
        ' rename notify every time.
        If MyBase.DeleteSheet() Then
            clEmbed.SheetsModified()
            Return True
        Else
            Return False
        End If
    End Function
End Class
