' Lets the user edit the page layout of the estimate's current report (printer, paper size,
' orientation, black-and-white, margins, centring and header/footer text) and writes it back on
' OK. The constructor takes the report and its settings from the estimate form. It fills the
' controls from either the active worksheet's PageSetup or the report settings object, then lists
' the printers. Selecting a printer reloads the paper list through the selection-changed handler.
' Margins are shown in whole millimetres but stored in points, and the page setup and report
' settings are only written in the OK handler.
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class frmPageSettings

    ''' <summary>
    ''' The estimate's report; its runtime type decides whether the worksheet PageSetup, the report
    ''' settings, or both are read and written.
    ''' </summary>
    Private clReport As clReportsBase
    ''' <summary>
    ''' Estimate form that supplies EditEnabled and a PrinterSettings object cached across openings
    ''' of this dialog.
    ''' </summary>
    Private frmestimate As frmEstimate
    Private ReportSettings As clReportSettings

#Region "PRIVATE VARIABLES"
    ''' <summary>
    ''' Paper kinds mapped to the selected printer's System.Drawing paper sizes, rebuilt on every
    ''' printer change; for a printer not among the installed ones the single value is Nothing.
    ''' </summary>
    Private PaperSizes As Dictionary(Of System.Drawing.Printing.PaperKind, System.Drawing.Printing.PaperSize)
    ''' <summary>
    ''' Saved printer name appended by LoadPrinters when no installed printer matches, so
    ''' LoadPaperSizes can recognise it and skip querying its paper sizes.
    ''' </summary>
    Private UnknownPrinter As String = ""
#End Region

    ' Conversion of measurements between mm & points
    Friend Function ConvertMM2Points(ByVal mm As Integer) As Double
        ' 72 points per inch over 25.4 mm per inch: 10 mm gives 720 / 25.4 ≈ 28.35 points.
        Return (72 * mm) / 25.4
    End Function

    Friend Function ConvertPoints2MM(ByVal points As Double) As Integer
        ' The Double result is rounded to Integer on return, so 28.35 points gives 10 mm and 36
        ' points (12.7 mm) gives 13 mm; a round trip loses fractions of a millimetre.
        Return 25.4 * points / 72
    End Function

    ' Setting up controls to reflect current settings in PageSetup
    Friend Sub InitializeControls()
        ' Overhead reports take their layout from the active worksheet; every other report type
        ' reads the stored report settings, which keep orientation as a Landscape flag rather than
        ' an enum.
        If TypeOf clReport Is clReportsOverhead Then
            With clReport.wbView.ActiveWorksheet.PageSetup
                ' Both radio buttons are set explicitly so the pair always reflects the stored
                ' orientation.
                rbOrientLandscape.Checked = IIf(.Orientation = PageOrientation.Landscape, True, False)
                rbOrientPortrait.Checked = IIf(.Orientation = PageOrientation.Portrait, True, False)
                chkPrintBW.Checked = .BlackAndWhite
                txtHeaderMargin.Text = CInt(ConvertPoints2MM(.HeaderMargin))
                txtFooterMargin.Text = CInt(ConvertPoints2MM(.FooterMargin))
                txtTopMargin.Text = CInt(ConvertPoints2MM(.TopMargin))
                txtBottomMargin.Text = CInt(ConvertPoints2MM(.BottomMargin))
                txtLeftMargin.Text = CInt(ConvertPoints2MM(.LeftMargin))
                txtRightMargin.Text = CInt(ConvertPoints2MM(.RightMargin))
                chkCenterHor.Checked = .CenterHorizontally
                chkCenterVer.Checked = .CenterVertically

                ' Header and footer sections go to private fields, not controls; they are only
                ' changed through the custom header dialog and written back in the OK handler.
                _txtHeaderLeft = .LeftHeader
                _txtHeaderCenter = .CenterHeader
                _txtHeaderRight = .RightHeader
                _txtFooterLeft = .LeftFooter
                _txtFooterCenter = .CenterFooter
                _txtFooterRight = .RightFooter
            End With
        Else
            With ReportSettings
                rbOrientLandscape.Checked = .Landscape
                rbOrientPortrait.Checked = Not .Landscape
                chkPrintBW.Checked = .BlackAndWhite
                txtHeaderMargin.Text = CInt(ConvertPoints2MM(.HeaderMargin))
                txtFooterMargin.Text = CInt(ConvertPoints2MM(.FooterMargin))
                txtTopMargin.Text = CInt(ConvertPoints2MM(.TopMargin))
                txtBottomMargin.Text = CInt(ConvertPoints2MM(.BottomMargin))
                txtLeftMargin.Text = CInt(ConvertPoints2MM(.LeftMargin))
                txtRightMargin.Text = CInt(ConvertPoints2MM(.RightMargin))
                chkCenterHor.Checked = .CenterHorizontally
                chkCenterVer.Checked = .CenterVertically

                _txtHeaderLeft = .LeftHeader
                _txtHeaderCenter = .CenterHeader
                _txtHeaderRight = .RightHeader
                _txtFooterLeft = .LeftFooter
                _txtFooterCenter = .CenterFooter
                _txtFooterRight = .RightFooter
            End With
        End If
    End Sub

#Region "CONSTRUCTOR"
    ''' <summary>
    ''' Controls must exist before InitializeControls fills them, and LoadPrinters runs last because
    ''' its selection triggers the paper list load, which needs clReport and ReportSettings already
    ''' set.
    ''' </summary>
    Public Sub New(ByVal frmestimate As frmEstimate)
        Me.frmestimate = frmestimate
        clReport = frmestimate.clReports
        ReportSettings = clReport.ReportSettings

        InitializeComponent()
        InitializeControls()

        ' Estimates that are not editable cannot open the header and footer editors, but the other
        ' settings stay editable.
        If Not frmestimate.EditEnabled Then
            btnHeaders.Enabled = False
            btnFooters.Enabled = False
        End If

        LoadPrinters()
    End Sub
#End Region

#Region "PRIVATE PROCEDURES"

    ''' <summary>
    ''' Lists each installed printer and selects the one named in the report settings; setting
    ''' SelectedItem raises the selection-changed event, which loads the paper list. An exception is
    ''' shown as a warning and may leave the list partly filled.
    ''' </summary>
    Private Sub LoadPrinters()
        Try
            Dim bFound As Boolean = False
            For Each sPrinter As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                lstPrinters.Items.Add(sPrinter)
                If sPrinter = ReportSettings.PrinterName Then
                    lstPrinters.SelectedItem = sPrinter
                    bFound = True
                End If
            Next

            ' Added for the case where we use a custom PDF printer (so, not installed deeply into the O/S but connected via com/thread...
            If Not bFound Then
                ' Keeping the saved name in the list and selected means OK writes it back
                ' unchanged instead of switching to an installed printer.
                UnknownPrinter = ReportSettings.PrinterName
                lstPrinters.Items.Add(UnknownPrinter)
                lstPrinters.SelectedItem = UnknownPrinter
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.General_Error, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the paper list for the selected printer and reselects the report's current paper
    ''' size, falling back to the printer's default size and then to the first entry.
    ''' </summary>
    Private Sub LoadPaperSizes()
        Try
            PaperSizes = New Dictionary(Of System.Drawing.Printing.PaperKind, System.Drawing.Printing.PaperSize)

            ' Case of custom printer generating custom file sizes
            If lstPrinters.SelectedItem = UnknownPrinter Then
                ' This printer has no paper sizes to query and no driver dialog, so both controls
                ' are disabled and the list holds only the current size.
                lstPapers.Enabled = False
                btnPrinterSettings.Enabled = False

                ' We only create a collection with the paper size from our PageSetup.
                If TypeOf clReport Is clReportsOverhead Then
                    PaperSizes.Add(clReport.wbView.ActiveWorksheet.PageSetup.PaperSize, Nothing)
                Else
                    PaperSizes.Add(CType(ReportSettings.PaperSize, System.Drawing.Printing.PaperKind), Nothing)
                End If
            Else
                lstPapers.Enabled = True
                btnPrinterSettings.Enabled = True

                If lstPrinters.SelectedItem IsNot Nothing Then
                    PaperSizes = LorsaTro.Common.PrinterCache.GetPaperSizesReduced(lstPrinters.SelectedItem)
                End If
            End If

            Dim bFound As Boolean = False
            lstPapers.Items.Clear()
            ' Each key is read as a SpreadsheetGear.PaperSize and its enum name becomes the list
            ' text; OK and the printer-properties button match list text against these names, so
            ' the text must stay exactly as ToString gives it.
            For Each oPaperSize As SpreadsheetGear.PaperSize In PaperSizes.Keys
                Dim psPaperSize As String = oPaperSize.ToString()
                lstPapers.Items.Add(psPaperSize)

                If TypeOf clReport Is clReportsOverhead Then
                    If clReport.wbView.ActiveWorksheet.PageSetup.PaperSize = oPaperSize Then
                        lstPapers.SelectedItem = psPaperSize
                        bFound = True
                    End If
                Else
                    If (ReportSettings.PaperSize = oPaperSize) Then
                        lstPapers.SelectedItem = psPaperSize
                        bFound = True
                    End If
                End If
            Next

            ' Default paper size selection added in case that existing paper is not available in the new printer.
            If Not bFound And lstPapers.Items.Count > 0 Then
                Dim PaperKind As SpreadsheetGear.PaperSize = LorsaTro.Common.PrinterCache.GetDefaultPaperKind(lstPrinters.SelectedItem)

                If lstPapers.Items.Contains(PaperKind.ToString()) Then
                    lstPapers.SelectedItem = PaperKind.ToString()
                Else
                    lstPapers.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.General_Error, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
#End Region

#Region "CONTROLS EVENTS"

    ''' <summary>
    ''' Only checks that each margin box parses as a number in the current culture; negative or very
    ''' large values still pass.
    ''' </summary>
    Private Function MarginsAreValid() As Boolean
        Dim value As Double
        For Each box As System.Windows.Forms.Control In New System.Windows.Forms.Control() {txtHeaderMargin, txtFooterMargin, txtTopMargin, txtBottomMargin, txtLeftMargin, txtRightMargin}
            If Not Double.TryParse(box.Text, value) Then Return False
        Next
        Return True
    End Function

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If Not MarginsAreValid() Then
            MessageBox.Show(My.Resources.MustBeNumeric, My.Resources.General_Error, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Updates the Excel PageSetup with user defined parameters
        ' With the Application Server, we may receive a printer name not valid on the server.
        If ReportSettings.PrinterName <> lstPrinters.Text Then
            ' Clearing the cached PrinterSettings makes the printer-properties button build a
            ' fresh object for the new printer.
            ReportSettings.PrinterName = lstPrinters.Text
            frmestimate.CurrentPrinterSettings = Nothing
        End If

        ' Pivot reports update both the worksheet PageSetup here and the report settings below;
        ' overhead reports update only the worksheet, others only the settings.
        If (TypeOf clReport Is clReportsOverhead) OrElse (TypeOf clReport Is clReportsPivot) Then
            With clReport.wbView.ActiveWorksheet.PageSetup
                ' The selected text is compared with every SpreadsheetGear paper size name; if
                ' none matches, the paper size keeps its previous value.
                For Each wsPaperSize As SpreadsheetGear.PaperSize In [Enum].GetValues(GetType(SpreadsheetGear.PaperSize))
                    Dim psPaperSize As String = wsPaperSize.ToString()
                    If lstPapers.SelectedItem = psPaperSize Then
                        .PaperSize = wsPaperSize
                        Exit For
                    End If
                Next
                .Orientation = IIf(rbOrientLandscape.Checked, PageOrientation.Landscape, PageOrientation.Portrait)
                .BlackAndWhite = chkPrintBW.Checked
                ' The text is converted to Integer to call ConvertMM2Points, so an entry of 12.6
                ' becomes 13 mm, about 36.85 points.
                .HeaderMargin = ConvertMM2Points(txtHeaderMargin.Text)
                .FooterMargin = ConvertMM2Points(txtFooterMargin.Text)
                .TopMargin = ConvertMM2Points(txtTopMargin.Text)
                .BottomMargin = ConvertMM2Points(txtBottomMargin.Text)
                .LeftMargin = ConvertMM2Points(txtLeftMargin.Text)
                .RightMargin = ConvertMM2Points(txtRightMargin.Text)
                .CenterHorizontally = chkCenterHor.Checked
                .CenterVertically = chkCenterVer.Checked

                .LeftHeader = _txtHeaderLeft
                .CenterHeader = _txtHeaderCenter
                .RightHeader = _txtHeaderRight
                .LeftFooter = _txtFooterLeft
                .CenterFooter = _txtFooterCenter
                .RightFooter = _txtFooterRight
            End With
        End If

        If Not (TypeOf clReport Is clReportsOverhead) Then
            With ReportSettings
                For Each wsPaperSize As SpreadsheetGear.PaperSize In [Enum].GetValues(GetType(SpreadsheetGear.PaperSize))
                    Dim psPaperSize As String = wsPaperSize.ToString()
                    If lstPapers.SelectedItem = psPaperSize Then
                        .PaperSize = wsPaperSize
                        Exit For
                    End If
                Next
                .Landscape = rbOrientLandscape.Checked
                .BlackAndWhite = chkPrintBW.Checked
                .HeaderMargin = ConvertMM2Points(txtHeaderMargin.Text)
                .FooterMargin = ConvertMM2Points(txtFooterMargin.Text)
                .TopMargin = ConvertMM2Points(txtTopMargin.Text)
                .BottomMargin = ConvertMM2Points(txtBottomMargin.Text)
                .LeftMargin = ConvertMM2Points(txtLeftMargin.Text)
                .RightMargin = ConvertMM2Points(txtRightMargin.Text)
                .CenterHorizontally = chkCenterHor.Checked
                .CenterVertically = chkCenterVer.Checked

                .LeftHeader = _txtHeaderLeft
                .CenterHeader = _txtHeaderCenter
                .RightHeader = _txtHeaderRight
                .LeftFooter = _txtFooterLeft
                .CenterFooter = _txtFooterCenter
                .RightFooter = _txtFooterRight
            End With
        End If

        ' Setting DialogResult tells the caller of ShowDialog that the settings were applied.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Also fires while LoadPrinters selects the saved printer, which is how the paper list is
    ''' first filled.
    ''' </summary>
    Private Sub lstPrinters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstPrinters.SelectedIndexChanged
        LoadPaperSizes()
    End Sub

    Private Sub btnPrinterSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrinterSettings.Click
        ' The PrinterSettings object is created once and cached on the estimate form, so driver
        ' options chosen earlier carry over until OK changes the printer name.
        If (frmestimate.CurrentPrinterSettings Is Nothing) Then
            Dim pdPrintDoc As New System.Drawing.Printing.PrintDocument()
            frmestimate.CurrentPrinterSettings = pdPrintDoc.PrinterSettings
        End If
        Dim printerSettings = frmestimate.CurrentPrinterSettings

        Dim PrintProperties = New PrintProperties1.PrintProperties()

        ' Remember current settings made by user
        If printerSettings.PrinterName <> lstPrinters.Text Then printerSettings.PrinterName = lstPrinters.Text
        printerSettings.DefaultPageSettings.Landscape = rbOrientLandscape.Checked
        ' The selected list text is mapped back through PaperSizes to the printer's own
        ' System.Drawing paper size before the driver dialog opens.
        For Each ps As SpreadsheetGear.PaperSize In PaperSizes.Keys
            If ps.ToString() = lstPapers.SelectedItem Then
                printerSettings.DefaultPageSettings.PaperSize = PaperSizes(ps)
            End If
        Next

        ' Open the Printer Properties window
        If (PrintProperties.OpenPrinterPropertiesDialog(printerSettings, Handle)) Then
            ' Reload user settings (modified by properties dialog)
            rbOrientLandscape.Checked = printerSettings.DefaultPageSettings.Landscape
            rbOrientPortrait.Checked = Not printerSettings.DefaultPageSettings.Landscape

            ' The driver's chosen paper is matched by kind against the printer's sizes; if it is
            ' not in the list, the previous selection stays and a warning is shown.
            Dim bFound As Boolean = False
            For Each ps As SpreadsheetGear.PaperSize In PaperSizes.Keys
                If PaperSizes(ps).Kind = printerSettings.DefaultPageSettings.PaperSize.Kind Then
                    lstPapers.SelectedItem = ps.ToString()
                    bFound = True
                End If
            Next
            If Not bFound Then MdlCommonQDV.MsgBox(My.Resources.SelectedPaperSize, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Header and footer sections for the three positions, loaded by InitializeControls, edited by
    ''' the two button handlers and copied to the targets on OK.
    ''' </summary>
    Private _txtHeaderLeft As String
    Private _txtHeaderCenter As String
    Private _txtHeaderRight As String
    Private _txtFooterLeft As String
    Private _txtFooterCenter As String
    Private _txtFooterRight As String

    Private Sub btnHeaders_Click(sender As System.Object, e As System.EventArgs) Handles btnHeaders.Click
        ' The flag passed on is True only for overhead reports; the last constructor argument is
        ' False here and True in the footer handler, the only difference between the two calls.
        Dim bIsChangeEnabled As Boolean = TypeOf clReport Is clReportsOverhead

        Dim frm As Elegant.Ui.frmCustomHeader = New Elegant.Ui.frmCustomHeader(_txtHeaderLeft, _txtHeaderCenter, _txtHeaderRight, bIsChangeEnabled, False)
        ' Sections change only when the dialog returns OK; it is disposed either way because a
        ' form shown with ShowDialog is not disposed when it closes.
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            _txtHeaderLeft = frm.LeftSection
            _txtHeaderCenter = frm.CenterSection
            _txtHeaderRight = frm.RightSection
        End If
        frm.Dispose()
    End Sub

    Private Sub btnFooters_Click(sender As System.Object, e As System.EventArgs) Handles btnFooters.Click
        Dim bIsChangeEnabled As Boolean = TypeOf clReport Is clReportsOverhead

        ' Same flow as the header handler, passing the footer sections and True as the last
        ' argument.
        Dim frm As Elegant.Ui.frmCustomHeader = New Elegant.Ui.frmCustomHeader(_txtFooterLeft, _txtFooterCenter, _txtFooterRight, bIsChangeEnabled, True)
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            _txtFooterLeft = frm.LeftSection
            _txtFooterCenter = frm.CenterSection
            _txtFooterRight = frm.RightSection
        End If
        frm.Dispose()
    End Sub
End Class
End Namespace
