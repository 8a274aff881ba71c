' Routes the ribbon's column commands (add, paste, delete, cut, move, default layout, default
' titles, field manager) straight to the set manager form. It also wraps the base width, colour,
' alignment and cell-format operations so the active sheet is unprotected only while the change is
' made, and the form is then told about it. Every cell edit and every cleared cell goes through
' frmSetManager.EndEdit, which can refuse it. Clearing runs inside one GroupDB transaction that is
' committed only when every cell in the selection is accepted.
Imports System.Drawing
Imports System.Windows.Forms
Imports Elegant.Ui
Imports SpreadsheetGear
Imports MelneRia
Imports MelneRia.QData

Public Class clMyGuiConnector1
    Inherits clGuiConnector

    ''' <summary>
    ''' Form that holds the set data. Every command below and every edit check is forwarded to it,
    ''' and the constructor reads its myAPI for the base, so it must already exist when the
    ''' connector is built.
    ''' </summary>
    Dim frmSetManager As frmSetManager

    ''' <summary>
    ''' Connects a sheet of the set manager to the ribbon; exports go through the temporary workbook
    ''' XLTempSets.xlsx.
    ''' </summary>
    Public Sub New(ByVal mainform As Elegant.Ui.MainForm, ByVal wbview As MyWorkbookView, ByVal clUndo As clUndoBase2, ByVal frmSetManager As frmSetManager)
        MyBase.New(frmSetManager.myAPI, mainform, wbview, clUndo, "XLTempSets.xlsx")
        Me.frmSetManager = frmSetManager
    End Sub

    'Initialisation of event tables in order to get connection between the tabbuttons 
    'and the devisform (also in order to change their properties)
    Protected Overrides Sub InitializeEventTables()
        ' The base tables are filled first, then the column commands are added. FieldsManager and
        ' SetFieldsManager both open the same field manager.
        MyBase.InitializeEventTables()
        ExecuteHandlers.Add(ApplicationCommands.AddColumns, AddressOf AddColumns_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PasteColumn, AddressOf PasteColumn_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteSelectedColumns, AddressOf DeleteSelectedColumns_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CutSelectedColumns, AddressOf CutSelectedColumns_Executed)
        ExecuteHandlers.Add(ApplicationCommands.MoveSelectedColumnRight, AddressOf MoveSelectedColumnRight_Executed)
        ExecuteHandlers.Add(ApplicationCommands.MoveSelectedColumnLeft, AddressOf MoveSelectedColumnLeft_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DefaultLayout, AddressOf DefaultLayout_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DefaultColumnTitles, AddressOf DefaultColumnTitles_Executed)
        ExecuteHandlers.Add(ApplicationCommands.FieldsManager, AddressOf FieldsManager_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SetFieldsManager, AddressOf FieldsManager_Executed)


    End Sub

    Private Sub AddColumns_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        frmSetManager.ColumnsAdd()
    End Sub

    Private Sub PasteColumn_Executed(ByVal sender As System.Object, ByVal e As CommandExecutedEventArgs)
        frmSetManager.ColumnsPaste()
    End Sub

    Private Sub DeleteSelectedColumns_Executed(ByVal sender As System.Object, ByVal e As CommandExecutedEventArgs)
        ' False deletes the selected columns; the cut handler below passes True to the same form
        ' method.
        frmSetManager.ColumnsRemove(False)
    End Sub

    Private Sub CutSelectedColumns_Executed(ByVal sender As System.Object, ByVal e As CommandExecutedEventArgs)
        frmSetManager.ColumnsRemove(True)
    End Sub

    Private Sub MoveSelectedColumnRight_Executed(ByVal sender As System.Object, ByVal e As CommandExecutedEventArgs)
        frmSetManager.ColumnsRight()
    End Sub

    Private Sub MoveSelectedColumnLeft_Executed(ByVal sender As System.Object, ByVal e As CommandExecutedEventArgs)
        frmSetManager.ColumnsLeft()
    End Sub

    Private Sub DefaultLayout_Executed(ByVal sender As System.Object, ByVal e As CommandExecutedEventArgs)
        frmSetManager.ColumnsDefaultFormat()
    End Sub

    Private Sub DefaultColumnTitles_Executed(ByVal sender As System.Object, ByVal e As CommandExecutedEventArgs)
        frmSetManager.ColumnsDefaultTitles()
    End Sub

    Private Sub FieldsManager_Executed(ByVal sender As System.Object, ByVal e As CommandExecutedEventArgs)
        frmSetManager.FieldManagerLaunch()
    End Sub

    ''' <summary>
    ''' The base width dialog runs with the sheet unprotected, and the form is told only when it
    ''' returns OK. The sheet is protected again in Finally even after an error; if the base call
    ''' throws, result keeps its default DialogResult.None, so callers never see OK.
    ''' </summary>
    Public Overrides Function ColumnWidth() As System.Windows.Forms.DialogResult
        Dim result As System.Windows.Forms.DialogResult
        wbview.ActiveWorksheet.Unprotect("")
        Try
            result = MyBase.ColumnWidth()
            If result = System.Windows.Forms.DialogResult.OK Then
                frmSetManager.ColumnWidth()
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            wbview.ActiveWorksheet.Protect("")
        End Try
        Return result
    End Function


    Public Overrides Sub ClearCellsContent_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' Selections of whole columns or whole rows are ignored, so nothing is cleared for them.
        If wbview.RangeSelection.IsEntireColumns Or wbview.RangeSelection.IsEntireRows Then
            Exit Sub
        End If
        ' All cleared cells are written in one GroupDB transaction: either every cell is accepted
        ' and committed, or the first refusal undoes them all.
        frmSetManager.GroupDB.BeginTransaction()

        Try
            frmSetManager.UnprotectWorkbooks()
            MyBase.ClearCellsContent_Executed(sender, e)
            ' Each cell of the selection is reported to the form as an empty entry. At the first
            ' cell EndEdit refuses, the transaction is rolled back, the list of sets is reloaded
            ' at the active row, and the remaining cells are not checked.
            For Each rng As IRange In wbview.RangeSelection
                If Not frmSetManager.EndEdit(rng.Row, rng.Column, "") Then
                    frmSetManager.GroupDB.RollbackTransaction()
                    frmSetManager.LoadListOfSets(wbview.ActiveCell.Row, True)
                    Exit Sub
                End If
            Next
            frmSetManager.GroupDB.CommitTransaction()

        Catch ex As Exception
            ' An exception takes the same rollback and reload path and is reported.
            frmSetManager.GroupDB.RollbackTransaction()
            frmSetManager.LoadListOfSets(wbview.ActiveCell.Row, True)
            Utility.MyError(ex, True)
        Finally
            ' Finally also runs after the Exit Sub inside the loop, so both workbooks are
            ' protected again on every path.
            frmSetManager.ProtectWorkBooks()
        End Try

    End Sub

    Public Overrides Sub AutofitColumnWidth_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        ' Unlike ColumnWidth, the form is told of the new widths without checking any result.
        ' Errors are reported, and the sheet is protected again in Finally.
        wbview.ActiveWorksheet.Unprotect("")
        Try
            MyBase.AutofitColumnWidth_Executed(sender, e)
            frmSetManager.ColumnWidth()
        Catch ex As Exception
            Utility.MyError(ex, True)          'allow Tot run even if there is an error in this part
        Finally
            wbview.ActiveWorksheet.Protect("")
        End Try
    End Sub

    ''' <summary>
    ''' Format Cells (Ctrl ! ) accto the arguments and store the formatdefinition in the database
    ''' Formatdefinition exists because in setsmanager, if enlarging group, column must be formatted before and the format is transfered to new data
    ''' </summary>
    ''' <param name="category">Category on which the form must focus</param>
    ''' <param name="enabledCategories">Flags which categories must be active</param>
    ''' <param name="DisabledAlignmentCategory">Flags which horizontalKeus must be activated or inactivated</param>
    ''' <param name="DisabledFontCategory">flags which fonteigenschaften must be activated or inactivated</param>
    Protected Overrides Sub Format_Cells(
        ByVal category As MelneRia.FormatCells.CategoryFlags,
        ByVal enabledCategories As MelneRia.FormatCells.CategoryFlags,
        ByVal DisabledAlignmentCategory As MelneRia.ucFormatCellsAlignment.FormatDefinedFlags,
        ByVal DisabledFontCategory As MelneRia.ucFormatCellsFont.FormatDefinedFlags)

        ' Static, so the dialog opens on the category the user last confirmed, across calls; it
        ' starts on font.
        Static staticCategory As FormatCells.CategoryFlags = FormatCells.CategoryFlags.font
        Dim rng As IRange


        ' A category equal to Nothing, the zero flag value, keeps the remembered category; any
        ' other value replaces it.
        If Not category = Nothing Then
            staticCategory = category
        End If
        Try
            rng = wbview.RangeSelection

            'Check for only date is allowed
            Select Case frmSetManager.CheckIfDateColumns()
                ' The caller's enabledCategories is replaced by the form's verdict. "DateAllowed"
                ' gives date formats, "Allowed" gives number formats, and any other answer,
                ' including an unknown string, leaves only font. Font is always available, so a
                ' date column opens with the date and font tabs.
                Case "DateAllowed"
                    enabledCategories = FormatCells.CategoryFlags.DateFormats Or FormatCells.CategoryFlags.font
                Case "Allowed"
                    enabledCategories = FormatCells.CategoryFlags.number Or FormatCells.CategoryFlags.font
                Case "NotAllowed"
                    enabledCategories = FormatCells.CategoryFlags.font
                Case Else
                    enabledCategories = FormatCells.CategoryFlags.font
            End Select
            Dim FormatCellDialogue As New FormatCells.FormatCellsDialog(wbview.RangeSelection, enabledCategories, staticCategory)
            ' On OK, the chosen tab is remembered and the format is applied with the sheet briefly
            ' unprotected. The ribbon font controls are then refreshed, and the form receives the
            ' same FormatCellsData so it can keep the column format. Cancel only disposes the
            ' dialog.
            If FormatCellDialogue.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                staticCategory = FormatCellDialogue.SelectedCategory
                Dim Format As MelneRia.FormatCellsData = FormatCellDialogue.OutputFields
                FormatCellDialogue.Dispose()
                wbview.ActiveWorksheet.Unprotect("")

                Me.commandLauncher.ExcelFormatCells(wbview.RangeSelection, Format)
                wbview.ActiveWorksheet.Protect("")
                AdaptFontControlsData()
                frmSetManager.FormatCells(Format)
                ChangesDone = True
            Else
                FormatCellDialogue.Dispose()
            End If
            FormatCellDialogue = Nothing
        Catch ex As Exception
            Utility.MyError(ex, True)          'allow Tot run even if there is an error in this part
        End Try
    End Sub

    ''' <summary>
    ''' The base applies the colour on the unprotected sheet; the form is notified only after
    ''' protection is restored. SetHorizontalAlignment below follows the same order.
    ''' </summary>
    Public Overrides Sub SetBackgroundColor(ByVal color As System.Drawing.Color)
        wbview.ActiveWorksheet.Unprotect("")
        MyBase.SetBackgroundColor(color)
        wbview.ActiveWorksheet.Protect("")
        frmSetManager.BackgroundColorChanged(color)
    End Sub

    Public Overrides Sub SetHorizontalAlignment(ByVal HorAlign As HAlign)
        wbview.ActiveWorksheet.Unprotect("")
        MyBase.SetHorizontalAlignment(HorAlign)
        wbview.ActiveWorksheet.Protect("")
        frmSetManager.HorAlignmentChanged(HorAlign)
    End Sub

    Protected Overrides Sub MyEndEdit(sender As MyWorkbookView, e As MyWorkbookView.myEventParams)

        ' The form validates and stores the entry for the active cell. If it refuses, the edit is
        ' cancelled and the base end-edit handling is skipped.
        If Not frmSetManager.EndEdit(wbview.ActiveCell.Row, wbview.ActiveCell.Column, e.entry) Then
            e.cancel = True
            Exit Sub
        End If
        MyBase.MyEndEdit(sender, e)
    End Sub

End Class
