Namespace Quick_Devis.NET
Partial Public Class clReportSettings

    ''' <summary>
    ''' Checks the printer of the profile on this computer: no printer takes the default printer;
    ''' a printer that is not installed (a profile made elsewhere, or a custom PDF printer) is kept
    ''' and flagged UnknownPrinter (the preview is then refused and the page settings offer only
    ''' its paper size). The paper size is checked against the printer when printing
    ''' (clReportsBase.IsPaperSizeSupportedForPrinter asks the user).
    ''' </summary>
    Friend Sub CheckAndAdaptPrinterAndPaperSize()
        UnknownPrinter = False
        Try
            If String.IsNullOrEmpty(PrinterName) Then
                Using PrintD As New System.Drawing.Printing.PrintDocument
                    PrinterName = PrintD.DefaultPageSettings.PrinterSettings.PrinterName
                End Using
                Exit Sub
            End If
            Dim Installed As Boolean = False
            For Each Printer As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                If String.Equals(Printer, PrinterName, StringComparison.OrdinalIgnoreCase) Then
                    PrinterName = Printer
                    Installed = True
                    Exit For
                End If
            Next
            UnknownPrinter = Not Installed
            ' A paper size that is no known kind becomes A4.
            If PaperSize <= 0 Then PaperSize = System.Drawing.Printing.PaperKind.A4
        Catch ex As Exception
            ' Without a printing system the profile is kept as it is.
        End Try
    End Sub

End Class
End Namespace
