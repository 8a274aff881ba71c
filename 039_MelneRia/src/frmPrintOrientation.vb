' Lets the user pick portrait or landscape for the given workbook view's active worksheet and then
' print or preview it, with all captions taken from localized resources.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Public Class frmPrintOrientation
    ''' <summary>
    ''' Supplied by the constructor; both print buttons change its active worksheet's page setup.
    ''' </summary>
    Private wbview As WorkbookView

    Sub New(wbView As WorkbookView)
        Me.InitializeComponent()
        Me.wbview = wbView
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        ' Landscape only when rbLandscape is checked, otherwise portrait; the setting stays on the
        ' worksheet afterwards.
        wbview.ActiveWorksheet.PageSetup.Orientation = If(rbLandscape.Checked, SpreadsheetGear.PageOrientation.Landscape, SpreadsheetGear.PageOrientation.Portrait)
        ' The form stays open after printing.
        wbview.Print(False)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Private Sub btnPrintPreview_Click(sender As Object, e As EventArgs) Handles btnPrintPreview.Click
        ' Same orientation rule as btnPrint; keep the two in step.
        wbview.ActiveWorksheet.PageSetup.Orientation = If(rbLandscape.Checked, SpreadsheetGear.PageOrientation.Landscape, SpreadsheetGear.PageOrientation.Portrait)
        wbview.PrintPreview()
    End Sub

    Private Sub frmPrintOrientation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Runs on Load so captions are replaced before first display.
        Me.Localize()
    End Sub

    Private Sub Localize()
        'This method is used to localize the Form elements into the user language
        Me.Text = My.Resources.PrintOrientation_Caption
        rbPortrait.Text = My.Resources.PrintOrientation_PrintPortrait
        rbLandscape.Text = My.Resources.PrintOrientation_PrintLandscape
        btnPrint.Text = My.Resources.General_Print
        btnPrintPreview.Text=My.Resources.General_Preview
        btnCancel.Text = My.Resources.General_Cancel
    End Sub
End Class
