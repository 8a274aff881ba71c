' Previews a report one page at a time. Setting clReport shows a one-page MyPrintDocument built
' from the first printable, and each change of the page selector rebuilds that document for the
' chosen page. While the report's MultiReport is not ready, the page total is unknown: endpage
' stays -1, the selector allows up to 10000, the label shows "?", and a timer keeps reloading the
' printables until the total is known. A successful page setup calls Reinit, which clears the page
' state so that the next timer tick reapplies the page setup and then rebuilds the preview.
Imports System.Drawing.Printing
Imports System.Windows.Forms.VisualStyles
Imports Elegant.Ui

Namespace Quick_Devis.NET
Public Class ctrlPrintPreview

    ''' <summary>
    ''' Holds the 1-based page last previewed, or -1 if none has been shown, so the first check
    ''' against the selector (minimum 1) always differs.
    ''' </summary>
    Dim CurrentPage As Integer = -1
    ''' <summary>
    ''' Holds the known page total, which is set only once IsReportReady is true; -1 means the total
    ''' is still unknown.
    ''' </summary>
    Dim endpage As Integer = -1
    Dim pagecount As Integer
    Dim _clReport As clReports
    Dim printables As List(Of SpreadsheetGear.IPrintable)
    Dim Reportsettings As clReportSettings
    ''' <summary>
    ''' Set by Reinit so that the next page rebuild calls SetPageSetup(False) exactly once.
    ''' </summary>
    Dim IsReinit As Boolean = False
    Dim zoomed As Boolean = False

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() 
    End Sub

    Public Property clReport() As clReports
        Get
            Return _clReport
        End Get

        Set(ByVal value As clReports)
            If value IsNot Nothing Then
                _clReport = value
                printables = _clReport.GetActivePrintables
                Reportsettings = _clReport.ReportSettings
                pagecount = printables.Count

                If _clReport.MultiReport.IsReportReady Then
                    endpage = pagecount

                End If

                Dim testprintables As New List(Of SpreadsheetGear.IPrintable)
                ' The preview starts on page 1, so the list holds only the first printable.
                testprintables.Add(printables.Item(0))
                Dim TestDocument As New MyPrintDocument(_clReport, testprintables, 1, 1, 1, endpage)

                ' The configured name is applied only if it matches an installed printer.
                If Reportsettings.PrinterName <> "" Then
                    For Each pname As String In PrinterSettings.InstalledPrinters
                        If pname = Reportsettings.PrinterName Then
                            TestDocument.PrinterSettings.PrinterName = Reportsettings.PrinterName
                            Exit For
                        End If
                    Next
                End If

                ' Without the configured printer installed, the preview uses the default printer.
                PrintPreviewControl.Document = TestDocument
                NumericUpDown1.Minimum = 1
                ' For example, endpage -1 gives a maximum of 10000 and the label "?", while
                ' endpage 12 gives a maximum of 12 and the label "12".
                NumericUpDown1.Maximum = If(endpage = -1, 10000, endpage)
                NumericUpDown1.Value = 1
                lblPages.Text = If(endpage = -1, "?", endpage.ToString)

                PrintPreviewControl.StartPage = 0

                If value IsNot Nothing Then
                    ' After each preview render, this handler returns the preview control to page
                    ' 0.
                    AddHandler TestDocument.EndPrint, AddressOf PrintDocument_EndPrint
                End If
            End If
        End Set
    End Property


    Friend Sub Reinit()
        ' Setting pagecount to -1 makes the Value <= pagecount test fail, and endpage -1 starts
        ' the timer, so no rebuild happens until a tick recounts the pages.
        pagecount = -1
        CurrentPage = -1
        endpage = -1
        NumericUpDown1.Value = 1
        IsReinit = True
        AdaptPageOrStartTimer()
    End Sub
    Private Sub PrintDocument_EndPrint(sender As Object, e As PrintEventArgs)
        If PrintPreviewControl.StartPage <> 0 Then
            PrintPreviewControl.StartPage = 0
        End If

    End Sub


    Private Sub ZoomButton_Click(sender As Object, e As EventArgs) Handles ZoomButton.Click
        ' Each click switches between actual size and full page.
        zoomed = Not zoomed
        If zoomed Then
            PrintPreviewControl.ZoomMode = ZoomMode.ActualSize
        Else
            PrintPreviewControl.ZoomMode = ZoomMode.FullPage
        End If
    End Sub
    Private WithEvents WaitTimer As New Timer

    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        AdaptPageOrStartTimer()
    End Sub

    Private Sub AdaptPageOrStartTimer()
        If NumericUpDown1.Value <> CurrentPage Then

            If NumericUpDown1.Value <= pagecount Then 'Evite de changer si le changement vient d'un changement de endpage ou de la réinitialisation


                ' The page setup is reapplied here, before the document is built, so the rebuilt
                ' page uses it.
                If IsReinit Then
                    _clReport.MultiReport.SetPageSetup(False)
                    IsReinit = False
                End If

                Dim testprintables As New List(Of SpreadsheetGear.IPrintable)
                ' The selector is 1-based and the list is 0-based, so page 3 maps to Item(2).
                testprintables.Add(printables.Item(Convert.ToInt32(NumericUpDown1.Value - 1)))
                Dim TestDocument As New MyPrintDocument(_clReport, testprintables, 1, CInt(NumericUpDown1.Value), CInt(NumericUpDown1.Value), endpage)

                If Reportsettings.PrinterName <> "" Then
                    For Each pname As String In PrinterSettings.InstalledPrinters
                        If pname = Reportsettings.PrinterName Then
                            TestDocument.PrinterSettings.PrinterName = Reportsettings.PrinterName
                            Exit For
                        End If
                    Next
                End If

                PrintPreviewControl.Document = TestDocument
                ' Recording the page stops the same selector value from rebuilding the preview
                ' again.
                CurrentPage = CInt(NumericUpDown1.Value)
                AdaptEndPage()
            End If
        End If
        WaitTimer.Enabled = If(endpage = -1, True, False) 'Si le rapport est "vide" le dernier nombre de pages est -1. Il faut donc faire tourner le timer tant que ce n'est pas le cas.

    End Sub

    Private Sub AdaptEndPage()

        ' The count follows the printables list, which can grow as each tick reloads it.
        pagecount = printables.Count
        If _clReport.MultiReport.IsReportReady Then
            endpage = pagecount
        End If

        NumericUpDown1.Minimum = 1
        NumericUpDown1.Maximum = If(endpage = -1, 10000, endpage)
        lblPages.Text = If(endpage = -1, "?", endpage.ToString)

    End Sub

    Private Sub WaitTimer_Tick(sender As Object, e As EventArgs) Handles WaitTimer.Tick
        ' The printables are reloaded on each tick because the report may still be adding pages.
        printables = _clReport.GetActivePrintables
        AdaptEndPage()
        AdaptPageOrStartTimer()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        _clReport.Print(-1)
    End Sub

    Private Sub btnPrintCurrent_Click(sender As Object, e As EventArgs) Handles btnPrintCurrent.Click
        ' Holds -1 if no page has been built since the last Reinit.
        _clReport.Print(CurrentPage)
    End Sub

    Private Sub btnPageSetup_Click(sender As Object, e As EventArgs) Handles btnPageSetup.Click

        ' The preview is reset only when PageSetup returns True.
        If _clReport.PageSetup Then
            Reinit()
        End If

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ParentForm.Close()
    End Sub

    Private Sub ctrlPrintPreview_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' The timer is stopped before it is disposed, so no further Tick touches the control's
        ' fields.
        WaitTimer.Enabled = False
        WaitTimer.Dispose()
    End Sub
End Class
End Namespace
