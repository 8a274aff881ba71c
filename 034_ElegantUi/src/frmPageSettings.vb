' Lets the user edit the printer, paper, orientation, margins, centring and header/footer text of
' a page-settings object handed in by the caller. The constructor copies the object's values onto
' the controls, then fills the printer and paper lists and reselects the saved entries. Margins
' are stored in points in the object but shown in whole millimetres, converted both ways by the
' two helpers. Header and footer texts are edited in a separate dialog and held in private fields.
' Nothing is written back into the settings object until OK passes margin validation.
Imports System.Drawing.Printing
Imports SpreadsheetGear

Public Class frmPageSettings
    'Note: PageSettings contains information in points, this way the system will not round off the values and the
    '      calculated margin values will not differ from the values on the UI if it has been set more than one time.
    Private PageSettings As QDV.OurPageSettings
    ''' <summary>
    ''' Paper sizes the caller can offer. Only SpreadsheetGear paper sizes whose numeric value is a
    ''' key here appear in the paper list.
    ''' </summary>
    Private PaperSizes As Dictionary(Of PaperKind, System.Drawing.Printing.PaperSize)
    ''' <summary>
    ''' Passed unchanged to the header and footer dialogs.
    ''' </summary>
    Private DoNotAllowInsertionOfPath As Boolean
    ''' <summary>
    ''' Working copies of the six header/footer sections. They replace the settings' texts only when
    ''' OK is pressed, so Cancel discards any edits made in the sub-dialogs.
    ''' </summary>
    Private _txtHeaderLeft As String
    Private _txtHeaderCenter As String
    Private _txtHeaderRight As String
    Private _txtFooterLeft As String
    Private _txtFooterCenter As String
    Private _txtFooterRight As String

    ' 1 point is 1/72 of an inch
    Friend Function ConvertMM2Points(ByVal mm As Integer) As Double
        ' Example: 20 mm gives 72 * 20 / 25.4, about 56.69 points.
        Return (72 * mm) / 25.4
    End Function

    ' 1 point is 1/72 of an inch
    Friend Function ConvertPoints2MM(ByVal points As Double) As Integer
        ' The result is rounded to whole millimetres on return, so 56.69 points becomes 20, and 10
        ' points (about 3.53 mm) shows as 4.
        Return 25.4 * points / 72
    End Function

    Friend Sub InitializeControls()
        With PageSettings
            ' Setting Text here happens before the lists are filled. LoadPrinters and
            ' LoadPaperSizes, called afterwards, make the actual selection.
            lstPrinters.Text = .PrinterName
            lstPapers.Text = .PaperSize
            rbOrientLandscape.Checked = .Landscape
            rbOrientPortrait.Checked = Not .Landscape
            chkPrintBW.Checked = .BlackAndWhite
            txtHeaderMargin.Text = ConvertPoints2MM(.HeaderMargin)
            txtFooterMargin.Text = ConvertPoints2MM(.FooterMargin)
            txtTopMargin.Text = ConvertPoints2MM(.TopMargin)
            txtBottomMargin.Text = ConvertPoints2MM(.BottomMargin)
            txtLeftMargin.Text = ConvertPoints2MM(.LeftMargin)
            txtRightMargin.Text = ConvertPoints2MM(.RightMargin)
            chkCenterHor.Checked = .CenterHorizontally
            chkCenterVer.Checked = .CenterVertically
            _txtHeaderLeft = .LeftHeader
            _txtHeaderCenter = .CenterHeader
            _txtHeaderRight = .RightHeader
            _txtFooterLeft = .LeftFooter
            _txtFooterCenter = .CenterFooter
            _txtFooterRight = .RightFooter
        End With
    End Sub

    Public Sub New(PageSettings As QDV.OurPageSettings, PaperSizes As Dictionary(Of PaperKind, System.Drawing.Printing.PaperSize), DoNotAllowInsertionOfPath As Boolean)
        Me.PageSettings = PageSettings
        Me.PaperSizes = PaperSizes
        Me.DoNotAllowInsertionOfPath = DoNotAllowInsertionOfPath
        ' Inicializavimas būtų siūloma atlikti kviečiant procedūrą InitializeComponent
        InitializeComponent()
        ' Order matters: the controls must exist before InitializeControls runs, and the list
        ' loading comes after it so that its selection overrides the plain Text assignments.
        InitializeControls()
        LoadPaperSizes()
        LoadPrinters()
    End Sub

    Private Sub LoadPrinters()
        Try
            For Each sPrinter As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                lstPrinters.Items.Add(sPrinter)
            Next
            ' If the saved printer is not installed, the first installed printer is selected. With
            ' no printers installed, nothing is selected.
            Dim printerIndex As Integer = lstPrinters.FindStringExact(PageSettings.PrinterName)
            If printerIndex >= 0 Then
                lstPrinters.SelectedIndex = printerIndex
            ElseIf lstPrinters.Items.Count > 0 Then
                lstPrinters.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub LoadPaperSizes()
        Try
            Dim size As SpreadsheetGear.PaperSize
            Dim set_paper_size As Boolean = False
            For Each size In [Enum].GetValues(GetType(SpreadsheetGear.PaperSize))
                Dim s As String = size.ToString
                ' "Default" and "User" are left out even when the dictionary holds them. Each
                ' SpreadsheetGear value is looked up in the PaperKind-keyed dictionary by its
                ' numeric value.
                If Not (s = "Default" Or s = "User") And PaperSizes.ContainsKey(size) Then
                    lstPapers.Items.Add(s)
                    If PageSettings.PaperSize = size Then
                        lstPapers.SelectedItem = s
                        set_paper_size = True
                    End If
                End If
            Next
            ' Falls back to the first listed size when the saved size was filtered out or is not
            ' in the dictionary.
            If Not set_paper_size And lstPapers.Items.Count > 0 Then
                lstPapers.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Function MarginsAreValid() As Boolean
        Dim value As Double
        For Each box As System.Windows.Forms.Control In New System.Windows.Forms.Control() {txtHeaderMargin, txtFooterMargin, txtTopMargin, txtBottomMargin, txtLeftMargin, txtRightMargin}
            ' Every margin box must parse as a number, and the first failure rejects the whole
            ' set.
            If Not Double.TryParse(box.Text, value) Then Return False
        Next
        Return True
    End Function

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If Not MarginsAreValid() Then
            MessageBox.Show("Margins must be numbers in millimetres.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        With PageSettings
            .PrinterName = lstPrinters.Text
            ' Maps the selected name back to its enum value. If nothing matches, the existing
            ' paper size is kept.
            For Each size As SpreadsheetGear.PaperSize In [Enum].GetValues(GetType(SpreadsheetGear.PaperSize))
                Dim s As String = size.ToString
                If lstPapers.SelectedItem = s Then
                    .PaperSize = size
                    Exit For
                End If
            Next
            .Landscape = rbOrientLandscape.Checked
            .BlackAndWhite = chkPrintBW.Checked
            ' Each box's text is converted to a whole number of millimetres before being scaled to
            ' points.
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
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The settings object is left untouched because all edits live only in the controls and
        ' the private fields.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnHeaders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHeaders.Click
        ' The last argument is False here and True for footers. The three sections are kept only
        ' if the sub-dialog returns OK.
        Dim form As New frmCustomHeader(_txtHeaderLeft, _txtHeaderCenter, _txtHeaderRight, DoNotAllowInsertionOfPath, False)
        If form.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            _txtHeaderLeft = form.LeftSection
            _txtHeaderCenter = form.CenterSection
            _txtHeaderRight = form.RightSection
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        form.Dispose()
    End Sub

    Private Sub btnFooters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFooters.Click
        Dim form As frmCustomHeader = New Elegant.Ui.frmCustomHeader(_txtFooterLeft, _txtFooterCenter, _txtFooterRight, DoNotAllowInsertionOfPath, True)
        If form.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            _txtFooterLeft = form.LeftSection
            _txtFooterCenter = form.CenterSection
            _txtFooterRight = form.RightSection
        End If
        form.Dispose()
    End Sub
End Class
