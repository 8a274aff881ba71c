' Wraps a print preview control around a report. Assigning clReport builds a print document from
' the report's active worksheet, picks the report's preset printer if it is installed, and hands
' the document to the preview. The page selector, zoom toggle and buttons then act on that
' preview. Page setup reassigns the same report so the document is rebuilt. The constructor lays
' out the buttons once, from their current widths.
Namespace Quick_Devis.NET
''' <summary>
''' This class is the custom PrintPreviewControl and will set everything for the preview and printing.
''' </summary>
Public Class ctrlPrintPreviewOvh

    ''' <summary>
    ''' The print and page setup handlers call into this field, so a report must be assigned before
    ''' those buttons are used.
    ''' </summary>
    Private _clReport As clReportsBase

    Public Property clReport() As clReportsBase
        Get
            Return _clReport
        End Get
        Set(ByVal value As clReportsBase)
            ' Assigning Nothing is ignored, so the previous report and preview document stay in
            ' place.
            If Not (value Is Nothing) Then
                _clReport = value
                ' Cached here so the printer lookup below, and any later reassignment, reads the
                ' settings of the current report.
                Reportsettings = _clReport.ReportSettings

                Dim printobj As New Elegant.Ui.MainForm.PrintObject
                Dim localprintdocument As System.Drawing.Printing.PrintDocument

                printobj.WorkSheet = _clReport.wbView.ActiveWorksheet
                localprintdocument = Mainform.CreatePrintDocument(printobj)



                'Set the prechoosen printer.

                If Not (Reportsettings.PrinterName = "") Then

                    For Each cPrinter As String In Printing.PrinterSettings.InstalledPrinters
                        If cPrinter = Reportsettings.PrinterName Then
                            localprintdocument.PrinterSettings.PrinterName = Reportsettings.PrinterName
                            ' Leaves the loop at the first installed printer whose name matches,
                            ' so only a printer that exists is set.
                            GoTo onEnd
                        End If
                    Next
onEnd:

                End If

                ' Without the preset printer installed, the preview uses the default printer.
                PrintPreviewControl.Document = localprintdocument
            End If
        End Set
    End Property

    Dim Reportsettings As clReportSettings

    Dim IsReinit As Boolean = False
    ''' <summary>
    ''' Starts False, so the first zoom click switches to actual size and the next one back to full
    ''' page.
    ''' </summary>
    Dim zoomed As Boolean = False


    Public Sub New()
        InitializeComponent()
        adaptbuttonWidth()
    End Sub

    ''' <summary>
    ''' Places the buttons left to right after ZoomButton, 10 pixels apart, using each one's current
    ''' width. For example, ZoomButton at X 5 with width 80 puts btnPrint at X 95.
    ''' </summary>
    Private Sub adaptbuttonWidth()
        ' Zoom/Vergrößern abhängig von der Control Languaghe machen.
        Dim zoomwidth As Integer = ZoomButton.Width
        Dim printwidth As Integer = btnPrint.Width
        Dim printCurrentwidth As Integer = btnPrintCurrent.Width
        Dim pageSetupWidth As Integer = btnPageSetup.Width
        Dim cancelWidth As Integer = btnClose.Width

        Dim TmpLoc As New Point

        TmpLoc.X = ZoomButton.Location.X + zoomwidth + 10
        TmpLoc.Y = ZoomButton.Location.Y

        btnPrint.Location = TmpLoc

        TmpLoc.X = TmpLoc.X + printwidth + 10
        btnPrintCurrent.Location = TmpLoc

        TmpLoc.X = TmpLoc.X + printCurrentwidth + 10
        btnPageSetup.Location = TmpLoc

        TmpLoc.X = TmpLoc.X + pageSetupWidth + 10
        btnClose.Location = TmpLoc
    End Sub


    Private Sub _preview_PageCountChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintPreviewControl.PageCountChanged
        Me.Update()

        ' Update the page information and enable/disable the paging controls.
        Me.lblPages.Text = Me.PrintPreviewControl.PageCount.ToString()

        Me.NumericUpDown1.Minimum = 1
        Me.NumericUpDown1.Maximum = Me.PrintPreviewControl.PageCount

        ' A single-page document always shows page 1.
        If Me.PrintPreviewControl.PageCount = 1 Then
            Me.NumericUpDown1.Value = 1
        End If

    End Sub

    Private Sub ZoomButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomButton.Click
        zoomed = Not zoomed
        If zoomed Then
            ' Show the current page at actual size.
            Me.PrintPreviewControl.ZoomMode = ZoomMode.ActualSize

        Else
            Me.PrintPreviewControl.ZoomMode = ZoomMode.FullPage

        End If

    End Sub


    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        ' The selector counts pages from 1 while StartPage counts from 0, so a value of 3 shows
        ' page index 2.
        Me.PrintPreviewControl.StartPage = NumericUpDown1.Value - 1
    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Stops preview rendering before the hosting form is closed.
        PrintPreviewControl.Cancel()
        Me.ParentForm.Close()
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        ' Passes -1, while btnPrintCurrent passes the 1-based page chosen in NumericUpDown1.
        _clReport.Print(-1)
    End Sub

    Private Sub btnPrintCurrent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintCurrent.Click
        _clReport.Print(NumericUpDown1.Value)
    End Sub

    Private Sub btnPageSetup_Click(sender As Object, e As EventArgs) Handles btnPageSetup.Click
        ' The report is reassigned only when PageSetup returns True; this reruns the setter and
        ' rebuilds the preview with the new settings.
        If _clReport.PageSetup Then
            Me.clReport = _clReport
        End If
    End Sub
End Class
End Namespace
