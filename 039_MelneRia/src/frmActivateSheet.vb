''' <summary>
''' Lists the visible sheets of the workbook shown in a view and activates the one chosen (OK or a
''' double click). The active sheet is selected when the dialog opens.
''' </summary>
Public Class frmActivateSheet

    Private ReadOnly wbView As SpreadsheetGear.Windows.Forms.WorkbookView

    Public Sub New(wbView As SpreadsheetGear.Windows.Forms.WorkbookView)
        InitializeComponent()
        Me.wbView = wbView
        Me.Text = My.Resources.ActivateSheet
        btnOK.Text = My.Resources.General_OK
        btnCancel.Text = My.Resources.General_Cancel
    End Sub

    Private Sub frmActivateSheet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim workbook = wbView.ActiveWorkbook
        If workbook Is Nothing Then Return
        For Each sheet As SpreadsheetGear.ISheet In workbook.Sheets
            If sheet.Visible = SpreadsheetGear.SheetVisibility.Visible Then
                lstSheets.Items.Add(sheet.Name)
                If sheet Is wbView.ActiveSheet Then lstSheets.SelectedIndex = lstSheets.Items.Count - 1
            End If
        Next
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click, lstSheets.DoubleClick
        If lstSheets.SelectedItem Is Nothing Then Return
        wbView.ActiveWorkbook.Sheets(CStr(lstSheets.SelectedItem)).Select()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
