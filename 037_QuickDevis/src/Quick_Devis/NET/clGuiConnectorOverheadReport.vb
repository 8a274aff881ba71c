' Connects the overhead report's spreadsheet view to the ribbon, sending find, print, page setup,
' export, reindex, PDF and edit-mode commands to the report object or its estimate form instead of
' the base behaviour. It also keeps the report's NativeSheets and HiddenSheets lists in step with
' the workbook when sheets are hidden, unhidden, imported or deleted. After each change the lists
' are copied into the report's OverheadSettings as arrays. Helper sheets are recognised by marker
' text in cells IV2, IV3, IV5 and A1.
Imports MelneRia

Namespace Quick_Devis.NET
Public Class clGuiConnectorOverheadReport
    Inherits clGuiConnectorMergedCells

    ''' <summary>
    ''' Report whose sheet lists and settings this connector updates; it is assigned once, in the
    ''' constructor.
    ''' </summary>
    Private clReport As clReportsOverhead

    Public Sub New(ByVal MyAPI As QDAPI.Common, ByVal mainform As Elegant.Ui.MainForm, ByVal clReport As clReportsOverhead, ByVal wbview As MyWorkbookView, ByVal clUndo As clUndoBase2)
        ' The delegate is built from the clReport parameter, because this call runs before the
        ' field below is assigned.
        MyBase.New(MyAPI, mainform, wbview, clUndo, "XLReportOverhead.xls", False, AddressOf clReport.frmEstimate.SetCurrentConnector)
        Me.clReport = clReport
    End Sub

    Protected Overrides Sub InitializeEventTables()
        ' The base registers its handlers first, so the entries below add to that table.
        MyBase.InitializeEventTables()

        ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ListBookmark, AddressOf clReport.frmEstimate.ListBookmark_Executed)
        ' Removing the entry before adding it lets the form's export handler replace whatever the
        ' base registered for ExportToExcel.
        ExecuteHandlers.Remove(Elegant.Ui.ApplicationCommands.ExportToExcel)
        ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ExportToExcel, AddressOf clReport.frmEstimate.ExportToExcel_Executed)
        ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ExportToExcelComplete, AddressOf clReport.frmEstimate.ExportToExcelComplete_Executed)
        ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ExportToExcelWithFormulas, AddressOf clReport.frmEstimate.ExportToExcelWithFormulas_Executed)
        ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ExportToExcelFormulas, AddressOf clReport.frmEstimate.ExportToExcelFormulas_Executed)
        ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReindexEstimate, AddressOf clReport.frmEstimate.ReindexEstimate_Executed)
        ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.PDFReport, AddressOf clReport.frmEstimate.PDFReport_Executed)

    End Sub


    Public Overrides Sub EditMode_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        ' Data changes raised while the ribbon is being adapted are ignored, so they do not start
        ' or end editing.
        If Not MDIChildHandler.AdaptRibbonBusy Then
            Me.clReport.StartEditEndEdit(CBool(e.Command.Data))
        End If
    End Sub

    Public Overrides Sub InsertSheet()
        MyBase.InsertSheet()

        ' Header and footer use page-setup codes: &D and &T print the date and time, and &P and &N
        ' fill the page-number format.
        With wbview.ActiveWorksheet.PageSetup
            .LeftHeader = ""
            .CenterHeader = My.Resources.Resources.QDVVersion7
            .RightHeader = "&D &T"

            .LeftFooter = ""
            .CenterFooter = String.Format(My.Resources.Resources.PageXOfN, "&P", "&N")
            .RightFooter = ""

            .FitToPages = True
            ' A tall value of 0 together with a wide value of 1 scales the sheet to one page
            ' across, with no limit on the number of pages down.
            .FitToPagesTall = 0
            .FitToPagesWide = 1
        End With
    End Sub

    Protected Overrides Sub Find_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Me.clReport.frmEstimate.Search(False)
    End Sub


    Protected Overrides Sub PageSetup_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Me.clReport.PageSetup()
    End Sub

    Protected Overrides Sub Print_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Me.clReport.Print(-1)
    End Sub

    Protected Overrides Sub PrintPreview_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Me.clReport.PrintPreview()
    End Sub

    Public Overrides Sub HideSheet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


        'Cancel if Sheet is a filter or a listbox
        If wbview.ActiveWorksheet.Cells("IV2").Text = "LIST BOX" AndAlso wbview.ActiveWorksheet.Cells("IV5").Text <> "" Then
            ' Sheets marked "LIST BOX" with a non-empty IV5 are refused and stay visible.
            MdlCommonQDV.MsgBox(My.Resources.Resources.BreakdownSheetsCannotBeHidden, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If

        ' Only native sheets are recorded, and the Contains check stops the same name from being
        ' added twice.
        If Me.clReport.NativeSheets.Contains(wbview.ActiveWorksheet.Name) AndAlso Not Me.clReport.HiddenSheets.Contains(wbview.ActiveWorksheet.Name) Then
            Me.clReport.HiddenSheets.Add(wbview.ActiveWorksheet.Name)
            Me.clReport.OverheadSettings.HiddenSheets = Me.clReport.HiddenSheets.ToArray()
        End If

        MyBase.HideSheet_Executed(sender, e)
        ' The report recalculates after the base has hidden the sheet.
        Me.clReport.RangeChanged(Nothing)
    End Sub
    Public Overrides Sub UnhideSheet(ByVal SheetName As String)
        MyBase.UnhideSheet(SheetName)


        ' After the base unhides the sheet, the active sheet's name is dropped from HiddenSheets
        ' and the settings array is rebuilt.
        If Me.clReport.HiddenSheets.Contains(wbview.ActiveWorksheet.Name) Then
            Me.clReport.HiddenSheets.Remove(wbview.ActiveWorksheet.Name)
            Me.clReport.OverheadSettings.HiddenSheets = Me.clReport.HiddenSheets.ToArray()
        End If
    End Sub
    Protected Overrides Sub UnhideSheet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        MyBase.UnhideSheet_Executed(sender, e)
        Me.clReport.RangeChanged(Nothing)


    End Sub

    ''' <summary>
    ''' Builds the list of sheets offered for unhiding. Only sheets with Hidden visibility qualify,
    ''' so VeryHidden sheets are skipped, and marker sheets are filtered out. For example, a hidden
    ''' sheet with IV2 = "PLANNER" is listed only when the estimate has a Gantt feature, and a "LIST
    ''' BOX" sheet is listed only when its IV5 cell is empty.
    ''' </summary>
    Public Overrides Function GetHiddenSheets() As List(Of String)
        Dim lst As New List(Of String)

        For Each ws As SpreadsheetGear.IWorksheet In wbview.ActiveWorkbook.Worksheets
            If ws.Visible = SpreadsheetGear.SheetVisibility.Hidden _
                AndAlso ws.Cells("IV3").Text <> "TEMPLATE" _
                AndAlso ws.Cells("A1").Text <> "{HIDESHEET}" _
                AndAlso ws.Cells("A1").Text <> "{SHOWSHEET}" _
                AndAlso ws.Cells("A1").Text <> " " Then
                Select Case ws.Cells("IV2").Text
                    Case "NAMES"
                        'ignore this sheet
                    Case "PLANNER"
                        If Me.clReport.estimate.GanttFeature = QDAPI.Estimate.EGantt.None Then
                            Continue For
                        End If
                        lst.Add(ws.Name)
                    Case "LIST BOX"
                        If ws.Cells("IV5").Text <> "" Then
                            Continue For
                        End If
                        lst.Add(ws.Name)
                    Case Else
                        lst.Add(ws.Name)
                End Select
            End If
        Next

        Return lst
    End Function

    Protected Overrides Sub ImportFromExcel(ByVal Filename As String, ByVal MessageBeforeImport As Boolean)
        ' Reconciliation runs only when the import reports success.
        If ImportFromExcel2(Filename, MessageBeforeImport, False) Then
            Dim tmpWb As SpreadsheetGear.IWorkbook

            tmpWb = Me.clReport.wbView.ActiveWorkbook

            ' The loop works on a copy because NativeSheetRemoved may change NativeSheets during
            ' iteration.
            Dim ToBeRemove As List(Of String) = New List(Of String)(Me.clReport.NativeSheets)

            For Each item As String In ToBeRemove
                If tmpWb.Worksheets.Item(item) Is Nothing Then
                    Me.clReport.NativeSheetRemoved(item)
                Else
                    ' Each native sheet's HiddenSheets entry is brought in line with its imported
                    ' visibility, while VeryHidden sheets keep their current entry.
                    Select Case tmpWb.Worksheets.Item(item).Visible
                        Case SpreadsheetGear.SheetVisibility.VeryHidden
                            'Nothing Do
                        Case SpreadsheetGear.SheetVisibility.Hidden
                            If Me.clReport.HiddenSheets.Contains(item) Then
                                'Nothing Do
                            Else
                                Me.clReport.HiddenSheets.Add(item)
                            End If

                        Case SpreadsheetGear.SheetVisibility.Visible
                            If Me.clReport.HiddenSheets.Contains(item) Then
                                Me.clReport.HiddenSheets.Remove(item)
                            End If
                    End Select
                End If


            Next

            ' Both arrays are refreshed once, after all sheets have been reconciled.
            Me.clReport.OverheadSettings.NativeSheets = Me.clReport.NativeSheets.ToArray()
            Me.clReport.OverheadSettings.HiddenSheets = Me.clReport.HiddenSheets.ToArray()

        End If
    End Sub


    Public Overrides Function DeleteSheet() As Boolean

        ' DefaultButton2 makes Cancel the default answer, so pressing Enter does not delete the
        ' sheet.
        If MdlCommonQDV.MsgBox(My.Resources.Resources.Overhead_Msg_DoYouWishToDeleteSheet _
                               , MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question _
                               , My.Resources.Resources.Overhead_Msg_DeleteSheet _
                               , MsgBoxResult.Ok) = MsgBoxResult.Ok Then

            ' The name is captured first because ActiveWorksheet refers to another sheet once this
            ' one is deleted.
            Dim DelBreakdown As String = wbview.ActiveWorksheet.Name
            Try
                wbview.ActiveWorksheet.Delete()
            Catch ex As Exception
                ' On failure the error is reported and False is returned, leaving the sheet lists
                ' unchanged.
                MyError(ex, True)
                Return False
            End Try


            If Me.clReport.NativeSheets.Contains(DelBreakdown) Then
                Me.clReport.NativeSheetRemoved(DelBreakdown)
                Me.clReport.OverheadSettings.NativeSheets = Me.clReport.NativeSheets.ToArray()
                Me.clReport.OverheadSettings.HiddenSheets = Me.clReport.HiddenSheets.ToArray()

            End If
            ' The workbook is marked changed for any deleted sheet, whether or not it was native.
            MyBase.ChangesDone = True
            Return True

        End If
        Return False
    End Function

End Class
End Namespace
