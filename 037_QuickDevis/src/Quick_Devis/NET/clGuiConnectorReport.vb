' Ties the report header worksheet view to the ribbon by extending the merged-cell connector with
' handlers that live on the clReports object given to the constructor. Row edits, merges, cell
' formatting, import, export and zoom go through the base behaviour, but each is guarded by or
' followed up with clReports calls. Those calls keep page breaks, the end-of-header row and the
' display reference in step with the sheet. ConnectAll adds the report handlers only while not yet
' connected, and DisConnectAll removes them after the base disconnect.
Imports MelneRia

Namespace Quick_Devis.NET
Public Class clGuiConnectorReport
    Inherits clGuiConnectorMergedCells


    ''' <summary>
    ''' Report object that owns the ribbon handlers and upkeep methods; set once in the constructor
    ''' and used by every override.
    ''' </summary>
    Private clReport As clReports
    Public Sub New(ByVal MyAPI As QDAPI.Common, ByVal mainform As Elegant.Ui.MainForm, ByVal clReport As clReports, ByVal wbview As MyWorkbookView, ByVal clUndo As MelneRia.clUndoBase2)
        ' The SetCurrentConnector delegate is bound to clReport.frmEstimate at this point, so that
        ' form must already exist when the connector is built.
        MyBase.New(MyAPI, mainform, wbview, clUndo, "XLReportHeaders.xlsx", False, New clGuiConnector.SetCurrentConnectorDelegate(AddressOf clReport.frmEstimate.SetCurrentConnector))
        Me.clReport = clReport

    End Sub

    ''' <summary>
    ''' When _Connected is already True nothing is added, so a repeated call does not attach each
    ''' report handler a second time and make it run twice.
    ''' </summary>
    Public Overrides Sub ConnectAll(Optional ByVal AlsoSave As Boolean = True)
        If Not _Connected Then
            MyBase.ConnectAll(AlsoSave)

            AddHandler Elegant.Ui.ApplicationCommands.ReportHeader.DataChanged, AddressOf clReport.ReportHeader_DataChanged
            AddHandler Elegant.Ui.ApplicationCommands.ReportPageHeader.DataChanged, AddressOf clReport.ReportPageHeader_DataChanged
            AddHandler Elegant.Ui.ApplicationCommands.ReportOptionPage.DataChanged, AddressOf clReport.ReportOptionPage_DataChanged
            AddHandler Elegant.Ui.ApplicationCommands.ReportFooter.DataChanged, AddressOf clReport.ReportFooter_DataChanged
            AddHandler Elegant.Ui.ApplicationCommands.ReportWBSBottom.DataChanged, AddressOf clReport.ReportWBSBottom_DataChanged
            AddHandler Elegant.Ui.ApplicationCommands.ReportPageBreaks.Executed, AddressOf clReport.ReportPageBreaks_Executed
            AddHandler Elegant.Ui.ApplicationCommands.ReportAddPageBreak.Executed, AddressOf clReport.ReportAddPageBreak_Executed

            AddHandler Elegant.Ui.ApplicationCommands.ReportRemovePageBreak.Executed, AddressOf clReport.ReportRemovePageBreak_Executed
            AddHandler Elegant.Ui.ApplicationCommands.ReportRemoveAllPageBreaks.Executed, AddressOf clReport.ReportRemoveAllPageBreaks_Executed

        End If
    End Sub
    ''' <summary>
    ''' Unlike ConnectAll this has no guard; RemoveHandler for a delegate that is not attached does
    ''' nothing.
    ''' </summary>
    Public Overrides Sub DisConnectAll()
        MyBase.DisConnectAll()

        RemoveHandler Elegant.Ui.ApplicationCommands.ReportHeader.DataChanged, AddressOf clReport.ReportHeader_DataChanged
        RemoveHandler Elegant.Ui.ApplicationCommands.ReportPageHeader.DataChanged, AddressOf clReport.ReportPageHeader_DataChanged
        RemoveHandler Elegant.Ui.ApplicationCommands.ReportOptionPage.DataChanged, AddressOf clReport.ReportOptionPage_DataChanged
        RemoveHandler Elegant.Ui.ApplicationCommands.ReportFooter.DataChanged, AddressOf clReport.ReportFooter_DataChanged
        RemoveHandler Elegant.Ui.ApplicationCommands.ReportWBSBottom.DataChanged, AddressOf clReport.ReportWBSBottom_DataChanged
        RemoveHandler Elegant.Ui.ApplicationCommands.ReportPageBreaks.Executed, AddressOf clReport.ReportPageBreaks_Executed
        RemoveHandler Elegant.Ui.ApplicationCommands.ReportAddPageBreak.Executed, AddressOf clReport.ReportAddPageBreak_Executed

        RemoveHandler Elegant.Ui.ApplicationCommands.ReportRemovePageBreak.Executed, AddressOf clReport.ReportRemovePageBreak_Executed
        RemoveHandler Elegant.Ui.ApplicationCommands.ReportRemoveAllPageBreaks.Executed, AddressOf clReport.ReportRemoveAllPageBreaks_Executed

    End Sub

    ''' <summary>
    ''' Drops only the base command wiring and leaves the report handlers attached.
    ''' </summary>
    Public Sub DisconnectOnlyNativeCommands()
        MyBase.DisConnectAll()
    End Sub

    Public Overrides Sub InsertRows()
        ' First row after the used range, e.g. used rows 0 to 9 give 0 + 10 = 10.
        Dim lastrow As Integer = wbview.ActiveWorksheet.UsedRange.Row + wbview.ActiveWorksheet.UsedRange.RowCount
        ' A selection starting at or below that row would insert after the end of the header, so
        ' it is refused.
        If wbview.RangeSelection.Row >= lastrow Then
            MsgBox(My.Resources.Resources.NoInsertAfterEndOfHeader, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub

        End If

        ' Clips the selection to whole rows 0 to lastrow - 1, e.g. selected rows 8 to 12 with
        ' lastrow 10 become rows 8 to 9.
        Dim InterSectedRange As SpreadsheetGear.IRange = wbview.RangeSelection.Intersect(wbview.ActiveWorksheet.Cells(0, 0, lastrow - 1, 0).EntireRow)

        ' Intersect gives Nothing when no part of the selection lies inside the used rows.
        If InterSectedRange IsNot Nothing Then
            ' The base insert acts on RangeSelection, so the clipped range must be set first.
            wbview.RangeSelection = InterSectedRange
            MyBase.InsertRows()
            clReport.AdaptDisplayReference()


        End If
    End Sub
    Public Overrides Sub DeleteRows()
        ' Refuses any deletion that reaches the last used row, e.g. used rows 0 to 9 sum to 10,
        ' and selecting rows 8 to 9 gives 8 + 2 = 10, so it is rejected.
        If wbview.RangeSelection.Row + wbview.RangeSelection.RowCount >= wbview.ActiveWorksheet.UsedRange.Row + wbview.ActiveWorksheet.UsedRange.RowCount Then
            MsgBox(My.Resources.Resources.NotAllowedToRemoveEndOfHeader, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If

        ' Runs before the base delete, while the selected rows and their page breaks still exist.
        clReport.RemovePagebreakIfPagebreakLineRemoved(wbview.RangeSelection)

        MyBase.DeleteRows()

        clReport.AdaptDisplayReference()

    End Sub

    ''' <summary>
    ''' General insert and delete are routed to the row-level overrides so that their checks also
    ''' apply to them.
    ''' </summary>
    Public Overrides Sub InsertGeneral_executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        InsertRows()
    End Sub
    Public Overrides Sub DeleteGeneral_executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        DeleteRows()
    End Sub

    Protected Overrides Sub ImportFromExcel(ByVal Filename As String, MessageBeforeImport As Boolean)
        ' After import every part is marked changed, the end-of-header row is checked again and
        ' the display reference is refreshed.
        MyBase.ImportFromExcel(Filename, MessageBeforeImport)
        clReport.MarkAllChanged(True)
        clReport.CheckAndAdaptEndOfHeaderRow()
        clReport.AdaptDisplayReference()

    End Sub

    Protected Overrides Sub ExportToExcel_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        MyBase.ExportToExcel_Executed(sender, e)
        clReport.AdaptDisplayReference()

    End Sub
    Public Overrides Sub MergeAndCenter_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        ' Merging is refused whenever the selection holds a page break.
        If clReport.CurrentRangeContainsPageBreaks(wbview.RangeSelection) Then
            MsgBox(My.Resources.Resources.NoMergingOnPageBreaks, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If
        MyBase.MergeAndCenter_Executed(sender, e)
    End Sub
    Public Overrides Sub MergeCells_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        If clReport.CurrentRangeContainsPageBreaks(wbview.RangeSelection) Then
            MsgBox(My.Resources.Resources.NoMergingOnPageBreaks, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If
        MyBase.MergeCells_Executed(sender, e)
    End Sub
    Public Overrides Sub FormatCells_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        ' A selection with page breaks opens Format_Cells with explicit category and defined flags
        ' instead of going through the base handler.
        If clReport.CurrentRangeContainsPageBreaks(wbview.RangeSelection) Then
            Format_Cells(0, FormatCells.CategoryFlags.Number Or FormatCells.CategoryFlags.Alignment Or FormatCells.CategoryFlags.Font Or FormatCells.CategoryFlags.Border Or FormatCells.CategoryFlags.Fill Or FormatCells.CategoryFlags.Protection, ucFormatCellsAlignment.FormatDefinedFlags.Alignement, 0)

            Exit Sub
        End If
        MyBase.FormatCells_Executed(sender, e)
    End Sub

    Protected Overrides Sub ZoomFactor_Changed(sender As Object, Zoomfactor As Integer)
        ' Skipped while the ribbon is being adapted, whereas SetZoomFactor below applies the zoom
        ' unconditionally.
        If Not MDIChildHandler.AdaptRibbonBusy Then
            clReport.Zoom(Zoomfactor)

        End If
    End Sub
    Public Overrides Sub SetZoomFactor(ZoomFactor As Integer)
        clReport.Zoom(ZoomFactor)
    End Sub

    Protected Overrides Sub RangeChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)
        MyBase.RangeChanged(sender, e)
        ' Only a change that covers whole rows and whole columns at once, that is the entire
        ' sheet, triggers a refresh of the display reference.
        If e.Range.IsEntireColumns AndAlso e.Range.IsEntireRows Then
            clReport.AdaptDisplayReference()
        End If

    End Sub
End Class
End Namespace
