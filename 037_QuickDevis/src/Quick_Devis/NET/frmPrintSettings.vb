' Shows a modal print dialog for an estimate's report. It lists installed printers, preselects
' one, and offers all pages, the current page or a page range, plus a copy count. The constructor
' takes the report from the estimate form. Load fills the controls while the Loading flag blocks
' the printer-change handler. Print validates the input, copies the choices into the public fields
' and closes with OK, so callers read those fields only after an OK result. The page-settings link
' runs Load again after a successful page setup.
Imports System.Drawing.Printing
Namespace Quick_Devis.NET
Partial Public Class frmPrintSettings

    ''' <summary>
    ''' Fields are set before InitializeComponent so that Load can use them. When AllowPages is
    ''' False, the page-range option and its boxes stay disabled for the dialog's lifetime.
    ''' </summary>
    Sub New(ByVal frmestimate As frmEstimate, ByVal CurrentPage As Integer, ByVal SelectCurrentPage As Boolean, ByVal AllowPages As Boolean)

        Me.frmestimate = frmestimate
        clreport = frmestimate.clReports
        _CurrentPage = CurrentPage
        Me.SelectCurrentPage = SelectCurrentPage

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        If AllowPages = False Then
            rbPages.Enabled = False
            txtFrom.Enabled = False
            txtTo.Enabled = False
        End If

    End Sub
    Dim clreport As clReportsBase
    ''' <summary>
    ''' A value of -1 means there is no current page, and Load then disables the current-page
    ''' option.
    ''' </summary>
    Dim _CurrentPage As Integer = -1
    Dim SelectCurrentPage As Boolean = False
    Public Copies As Integer
    Public AllPages As Boolean
    Public CurrentPage As Boolean
    Public Pages As Boolean
    Public FromPage As Integer
    Public ToPage As Integer
    Public PrinterName As String
    ''' <summary>
    ''' True only while Load runs, so setting cmbPrinter.SelectedItem there does not trigger the
    ''' paper-size check in cmbPrinter_SelectedIndexChanged.
    ''' </summary>
    Private Loading As Boolean = False
    Private Sub frmPrintSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Loading = True
            cmbPrinter.Items.Clear()


            ' Parcours de la collection
            For Each strPrinterInstalled As String In PrinterSettings.InstalledPrinters
                ' Traitement
                cmbPrinter.Items.Add(strPrinterInstalled)
            Next

            ' When the report's saved printer is installed, it is selected and Print stays enabled
            ' without a paper-size check.
            If cmbPrinter.Items.Contains(clreport.ReportSettings.PrinterName) Then
                cmbPrinter.SelectedItem = clreport.ReportSettings.PrinterName
            Else

                Dim printDoc As New System.Drawing.Printing.PrintDocument
                Dim sDefault As String = printDoc.DefaultPageSettings.PrinterSettings.PrinterName
                If cmbPrinter.Items.Contains(sDefault) Then
                    cmbPrinter.SelectedItem = sDefault
                Else
                    cmbPrinter.SelectedIndex = 0
                End If
                ' When a fallback printer is chosen, Print is disabled until Timer1_Tick checks
                ' paper support after Load has finished.
                btnPrint.Enabled = False
                Timer1.Start()
            End If

            ' The dialog's SelectCurrentPage argument only takes effect when a current page
            ' exists; otherwise all pages is checked.
            If _CurrentPage = -1 Then
                rbCurrentPage.Enabled = False
                txtCurrent.Text = ""
                rbAllPages.Checked = True

            Else
                txtCurrent.Text = _CurrentPage
                If SelectCurrentPage = True Then
                    rbCurrentPage.Checked = True
                Else
                    rbAllPages.Checked = True
                End If

            End If

            ' The copy count comes from the estimate form's last printer settings, or defaults to
            ' 1.
            If frmestimate.CurrentPrinterSettings IsNot Nothing Then
                txtCopies.Text = frmestimate.CurrentPrinterSettings.Copies.ToString
            Else
                txtCopies.Text = "1"
            End If

        Finally
            Loading = False
        End Try

    End Sub

    ''' <summary>
    ''' Choosing current page or all pages clears and locks the range boxes; only rbPages unlocks
    ''' them.
    ''' </summary>
    Private Sub rbCurrentPage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCurrentPage.CheckedChanged
        If rbCurrentPage.Checked Then
            txtFrom.Text = ""
            txtTo.Text = ""
            txtFrom.Enabled = False
            txtTo.Enabled = False
        End If
    End Sub

    Private Sub rbAllPages_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAllPages.CheckedChanged
        If rbAllPages.Checked Then
            txtFrom.Text = ""
            txtTo.Text = ""
            txtFrom.Enabled = False
            txtTo.Enabled = False
        End If
    End Sub

    Private Sub rbPages_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPages.CheckedChanged
        txtFrom.Enabled = True
        txtTo.Enabled = True
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        ' IsNumeric guards the implicit String-to-Integer conversion on the next line.
        If Not IsNumeric(txtCopies.Text) Then
            MsgBox(My.Resources.Resources.TheNumberOfCopiesMustBeNumeric, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If
        Copies = txtCopies.Text
        AllPages = rbAllPages.Checked
        CurrentPage = rbCurrentPage.Checked
        Pages = rbPages.Checked

        If Pages = True Then

            If Not IsNumeric(txtFrom.Text) Or Not IsNumeric(txtTo.Text) Then
                MsgBox(My.Resources.Resources.TheFromAndToMustBeNumeric, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            End If

            FromPage = txtFrom.Text
            ToPage = txtTo.Text

            ' Page numbers start at 1, so a zero in either box is rejected.
            If FromPage = 0 Or ToPage = 0 Then
                MsgBox(My.Resources.Resources.FromAndToPageCannotBeZero, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            End If

            ' For example, From 5 and To 3 is rejected, while From 3 and To 5 passes.
            If FromPage > ToPage Then
                MsgBox(My.Resources.Resources.ToPageMustBeHigherThanFromPage, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            End If
        End If
        ' NeedEndPage records whether the choice depends on paging being complete. All pages
        ' always needs it. A range needs it when the report's flag says so, or when ToPage exceeds
        ' the pages already available, e.g. ToPage 12 with 10 available. Overhead and pivot
        ' reports skip that count.
        Dim NeedEndPage As Boolean = False
        If CurrentPage = True Then
            FromPage = _CurrentPage
            ToPage = _CurrentPage
            NeedEndPage = clreport.MultiReport.EndPageNeeded
        ElseIf AllPages = True Then
            NeedEndPage = True
        ElseIf Pages = True Then
            NeedEndPage = clreport.MultiReport.EndPageNeeded
            If Not TypeOf clreport Is clReportsOverhead AndAlso Not TypeOf clreport Is clReportsPivot Then
                If ToPage > CType(clreport, clReports).GetAvailablePrintables("") Then
                    NeedEndPage = True
                End If
            End If
        End If

        If NeedEndPage = True Then
            ' Printing is refused while paging is still running and the choice depends on it.
            If clreport.MultiReport.IsReportReady = False Then
                MsgBox(My.Resources.Resources.PleaseWaitTillPagingIsFinishedBeforePrint, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            End If

        End If
        ' The printer is read only after every check has passed, so the public fields are complete
        ' when OK is returned.
        PrinterName = cmbPrinter.SelectedItem


        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub cmbPrinter_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPrinter.SelectedIndexChanged
        If Loading Then Exit Sub
        ' Print is enabled only when the report's paper size is supported by the newly selected
        ' printer.
        btnPrint.Enabled = clreport.IsPaperSizeSupportedForPrinter(cmbPrinter.SelectedItem)
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Stopping first makes the timer fire once per Load.
        Timer1.Stop()
        btnPrint.Enabled = clreport.IsPaperSizeSupportedForPrinter(cmbPrinter.SelectedItem)
    End Sub

    Private Sub lnkPageSettings_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkPageSettings.LinkClicked

        ' After a successful page setup, Load refreshes the printer list and selection. The
        ' current-page option is then disabled, and a checked current-page choice moves to all
        ' pages.
        If clreport.PageSetup() Then
            frmPrintSettings_Load(Nothing, Nothing)
            If rbCurrentPage.Checked Then rbAllPages.Checked = True
            rbCurrentPage.Enabled = False
        End If

    End Sub

End Class
End Namespace
