' Test form for applying and checking cell number formats. One button opens the Format Cells
' dialog on ww.RangeSelection and runs the chosen output through ww's command manager, optionally
' exporting afterwards. Export saves to a temporary .xlsx and opens it with the system's default
' handler. Other buttons load a workbook file into ww, and write format codes plus per-culture
' currency and date samples onto the active sheet. The title shows the current thread culture.
Imports SpreadsheetGear

Public Class frmTestFormatCells

    ''' <summary>
    ''' Removes the right border of B2 on the active sheet, then exports so the result can be
    ''' inspected in the saved file.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        ww.ActiveWorksheet.Cells("B2").Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.None

        ExportAndOpenInExcel()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' Static keeps the last chosen category across clicks; it starts at Number on the first
        ' click.
        Static ct As FormatCells.CategoryFlags = FormatCells.CategoryFlags.Number

        ' All categories are offered, with ct preselected.
        Dim dialog As New FormatCells.FormatCellsDialog(ww.RangeSelection, FormatCells.CategoryFlags.All, ct)

        If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            ' Set ct so that we bring up the same category next time the Format Cells dialog is opened.
            ct = dialog.SelectedCategory

            ' The dialog's output is applied to the same range as a MyFormatcells command run
            ' through the command manager, not set on the cells directly.
            Dim myFormatCells As New MyFormatcells(ww.RangeSelection, dialog.OutputFields)
            ww.ActiveCommandManager.Execute(myFormatCells)
            If chkExport.Checked Then
                ExportAndOpenInExcel()
            End If
        End If
        ' Disposed whether or not OK was pressed.
        dialog.Dispose()
    End Sub

    Private Sub ExportAndOpenInExcel()
        Dim output As String = String.Empty
        ' Fixed name in the temp folder, so each export overwrites the previous file.
        output = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "format_cells_dialog.xlsx")

        'Try saving the worksheet.  (An exception will be thrown if the file is already open in Excel).
        Try
            ww.ActiveWorksheet.SaveAs(output, FileFormat.OpenXMLWorkbook)

            ' Start Excel and open the saved workbook.
            System.Diagnostics.Process.Start(output)

        Catch ex As Exception
            ' A failed save or launch is shown as a message box instead of propagating.
            Elegant.Ui.MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        ExportAndOpenInExcel()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            ' Using disposes the open-file dialog after the choice, even when an exception is
            ' thrown.
            Using ds As New OpenFileDialog
            ds.Title = My.Resources.OPENFILEDIALOG_OPENTREETABLE_TITLE
            ds.Filter = My.Resources.XLS_XLSX_Filter
            ds.CheckFileExists = True

            If ds.ShowDialog() = DialogResult.OK Then
                ' The selected path is loaded with the current culture passed to the factory.
                Dim wb As IWorkbook = Factory.GetWorkbook(ds.FileName, System.Globalization.CultureInfo.CurrentCulture)

                ' Set ActiveWorkbook to open the specified workbook in this WorkbookView.
                ww.ActiveWorkbook = wb

                ww.BackgroundCalculation = False
            End If
            End Using
        Catch ex As Exception
            Elegant.Ui.MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim formatNumber As String = String.Empty
        Dim formatMoney As String = String.Empty
        Dim formatDateLong As String = String.Empty
        Dim startRow As Integer = 1

        ' For indices 1 through 150, the format code at column index 2 is copied to column index
        ' 5, and its NumberFormatType name to index 6.
        Do Until startRow > 150

            formatNumber = ww.ActiveWorksheet.Cells(startRow, 2).NumberFormat
            ww.ActiveWorksheet.Cells(startRow, 5).Value = formatNumber

            formatNumber = ww.ActiveWorksheet.Cells(startRow, 2).NumberFormatType.ToString
            ww.ActiveWorksheet.Cells(startRow, 6).Value = formatNumber

            startRow += 1

        Loop

        ' Sample values: 4.52 for the currency column and the current date for the short-date
        ' column.
        Dim valueToString As Double = 4.52
        Dim valueToDate As DateTime = DateTime.Now
        Dim i As Integer = 0

        ' AllCultures includes neutral cultures; i starts at 0, so the first culture lands at row
        ' index 0 and each later one on the next row.
        For Each ci As System.Globalization.CultureInfo In System.Globalization.CultureInfo.GetCultures(System.Globalization.CultureTypes.AllCultures)

            ww.ActiveWorksheet.Cells(i, 8).Value = ci.Name
            ww.ActiveWorksheet.Cells(i, 9).Value = ci.DisplayName


            ' Neutral cultures get only name and display name; columns 10 to 12 are filled for
            ' specific cultures only.
            If Not ci.IsNeutralCulture Then
                ' "C" applies the culture's currency pattern, so under fr-FR 4.52 gets a decimal
                ' comma and a trailing euro sign.
                ww.ActiveWorksheet.Cells(i, 10).Value = valueToString.ToString("C", ci.NumberFormat)
                ww.ActiveWorksheet.Cells(i, 11).Value = ci.NumberFormat.CurrencySymbol
                ww.ActiveWorksheet.Cells(i, 12).Value = valueToDate.ToString("d", ci.DateTimeFormat)
            End If

            i += 1

        Next

    End Sub

    ''' <summary>
    ''' Fixed list of seven culture codes.
    ''' </summary>
    Public Shared Function CultureNames() As String()

        Return {"en-US", "fr-FR", "nl-BE", "nl-NL", "de-DE", "sk-SK", "it-IT"}

    End Function

    Private Sub frmTestFormatCells_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Title shows the culture's display name followed by its code in parentheses, for example
        ' "(fr-FR)".
        Text = "Test Format Cells, Current culture: " & Threading.Thread.CurrentThread.CurrentCulture.DisplayName & "(" & Threading.Thread.CurrentThread.CurrentCulture.Name & ")"
    End Sub
End Class
