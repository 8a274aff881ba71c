' Wraps a PrintPreviewControl with a page counter, a page selector, a zoom toggle and a cancel
' button. It also offers an on-demand mode in which the main form supplies the document only when
' the preview button is pressed.
Imports System.Drawing.Printing

Public Class ctrlPrintPreview
    Private _mainform As MainForm
    Public Property Document As PrintDocument
        Get
            Return PrintPreviewControl.Document
        End Get
        Set(ByVal value As PrintDocument)
            PrintPreviewControl.Document = value
        End Set
    End Property

    ''' <summary>
    ''' Whenever the preview reports a new page count, the selector range is reset to 1 through
    ''' PageCount; with a single page the value is forced back to 1.
    ''' </summary>
    Private Sub _preview_PageCountChanged(sender As Object, e As EventArgs) Handles PrintPreviewControl.PageCountChanged
        Me.Update()
        lblPages.Text = PrintPreviewControl.PageCount.ToString
        NumericUpDown1.Minimum = 1
        NumericUpDown1.Maximum = PrintPreviewControl.PageCount
        If PrintPreviewControl.PageCount = 1 Then
            NumericUpDown1.Value = 1
        End If
    End Sub

    Private zoomed As Boolean = False
    
    Private Sub ZoomButton_Click(sender As Object, e As EventArgs) Handles ZoomButton.Click

        ' The first click switches to actual size, and the next switches back to full page.
        zoomed = Not zoomed

        If zoomed Then
            PrintPreviewControl.ZoomMode = ZoomMode.ActualSize
        Else
            PrintPreviewControl.ZoomMode = ZoomMode.FullPage
        End If
    End Sub

    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        ' The selector is 1-based and StartPage is 0-based, so a value of 3 shows page index 2.
        PrintPreviewControl.StartPage = CInt(NumericUpDown1.Value - 1)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        PrintPreviewControl.Cancel()
    End Sub

    ''' <summary>
    ''' Tells the main form to switch mode, and shows the manual preview button only while on-demand
    ''' is checked.
    ''' </summary>
    Private Sub chkOnDemand_CheckedChanged(sender As Object, e As EventArgs) Handles chkOnDemand.CheckedChanged
        _mainform.PrintPreviewOnDemand(chkOnDemand.Checked)
        btnPreview.Visible = chkOnDemand.Checked
    End Sub

    Private Sub btnPreview_Click(sender As Object, e As EventArgs) Handles btnPreview.Click
        ' Replaces the previewed document with one the main form builds at this moment.
        Document = _mainform.GetPrintPreviewDocument()
    End Sub

    ''' <summary>
    ''' Stores the main form used by the on-demand and preview handlers.
    ''' </summary>
    Public Sub New(Mainform As MainForm)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _mainform = Mainform
    End Sub

End Class
