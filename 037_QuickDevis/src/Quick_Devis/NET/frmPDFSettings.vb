' Collects how a report should be printed (all pages, the current page or a From–To range) and,
' optionally, a PDF file to save to. Callers read the public fields after the dialog closes with
' OK. The Print button checks the range and whether paging has produced enough pages before it
' closes. The Save-as-PDF button picks a path, runs the same print checks, and keeps the path only
' if they pass.
Namespace Quick_Devis.NET
Public Class frmPDFSettings

    Dim _clReport As clReports
    ''' <summary>
    ''' -1 means no current page was passed in, and Load then disables the current-page option.
    ''' </summary>
    Private _CurrentPage As Integer = -1
    Public AllPages As Boolean
    Public CurrentPage As Boolean
    Public Pages As Boolean
    Public FromPage As Integer
    Public ToPage As Integer
    ''' <summary>
    ''' Stays empty unless a path is chosen through Save as PDF and the print checks pass.
    ''' </summary>
    Public SaveAsFile As String = ""
    Dim MatchingEstimate As QDAPI.Estimate

    Public Sub New(ByVal clReport As clReports, Optional ByVal CurrentPage As Integer = -1)
        _clReport = clReport
        _CurrentPage = CurrentPage
        MatchingEstimate = _clReport.estimate
        InitializeComponent()
    End Sub

    Private Sub frmPDFSettings_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If _CurrentPage = -1 Then
            rbCurrentPage.Enabled = False
            txtCurrent.Text = ""
        Else
            txtCurrent.Text = CStr(_CurrentPage)
        End If
        ' Checking this option also runs its CheckedChanged handler, which clears and disables the
        ' From and To boxes.
        rbAllPages.Checked = True
    End Sub

    Private Sub rbCurrentPage_CheckedChanged(sender As Object, e As EventArgs) Handles rbCurrentPage.CheckedChanged
        If Me.rbCurrentPage.Checked = True Then
            Me.txtFrom.Text = ""
            Me.txtTo.Text = ""
            Me.txtFrom.Enabled = False
            Me.txtTo.Enabled = False
        End If
    End Sub

    Private Sub rbAllPages_CheckedChanged(sender As Object, e As EventArgs) Handles rbAllPages.CheckedChanged
        If Me.rbAllPages.Checked = True Then
            Me.txtFrom.Text = ""
            Me.txtTo.Text = ""
            Me.txtFrom.Enabled = False
            Me.txtTo.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on both checking and unchecking; the other two handlers disable the boxes again when
    ''' their option becomes checked.
    ''' </summary>
    Private Sub rbPages_CheckedChanged(sender As Object, e As EventArgs) Handles rbPages.CheckedChanged
        Me.txtFrom.Enabled = True
        Me.txtTo.Enabled = True
    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrint.Click
        Me.AllPages = Me.rbAllPages.Checked
        Me.CurrentPage = Me.rbCurrentPage.Checked
        Me.Pages = Me.rbPages.Checked
        If Me.Pages = True Then
            ' IsNumeric accepts text such as "2.5", which CInt then rounds, so a From of "2.5"
            ' becomes page 2.
            If IsNumeric(Me.txtFrom.Text) = False Or IsNumeric(Me.txtTo.Text) = False Then
                MsgBox(My.Resources.Resources.TheFromAndToMustBeNumeric, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            Else
                Me.FromPage = CInt(Me.txtFrom.Text)
                Me.ToPage = CInt(Me.txtTo.Text)
                If Me.FromPage = 0 Or Me.ToPage = 0 Then
                    MsgBox(My.Resources.Resources.FromAndToPageCannotBeZero, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Exit Sub
                End If
                ' For example, From 3 and To 1 pass the numeric and zero checks but are stopped
                ' here.
                If Me.FromPage > Me.ToPage Then
                    MsgBox(My.Resources.Resources.ToPageMustBeHigherThanFromPage, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Exit Sub
                End If
            End If
        End If

        ' Set when the request may need pages that paging has not produced yet.
        Dim ReportNotReady As Boolean = False

        If Me.CurrentPage = True Then
            Me.FromPage = _CurrentPage
            Me.ToPage = _CurrentPage

            ReportNotReady = Me._clReport.MultiReport.EndPageNeeded()

            ' If the current page is 12 but only 10 pages are available, the report counts as not
            ' ready.
            If Me.ToPage > Me._clReport.GetAvailablePrintables("") Then
                ReportNotReady = True
            End If

        ElseIf Me.AllPages = True Then
            ' Printing every page always depends on paging being complete.
            ReportNotReady = True
        ElseIf Me.Pages = True Then
            ReportNotReady = Me._clReport.MultiReport.EndPageNeeded()
            If Me.ToPage > Me._clReport.GetAvailablePrintables("") Then
                ReportNotReady = True
            End If
        End If

        ' The warning appears only when pages may be missing and the report reports itself
        ' unfinished.
        If ReportNotReady = True And Me._clReport.MultiReport.IsReportReady() = False Then
            MsgBox(My.Resources.Resources.PleaseWaitTillPagingIsFinishedBeforePrint, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnSaveAsPDF_Click(sender As Object, e As EventArgs) Handles btnSaveAsPDF.Click
        Dim dlg As New SaveFileDialog
        Try
            dlg.Title = My.Resources.Resources.SaveReportProfile
            dlg.Filter = "PDF (*.pdf)|*.pdf"
            dlg.CheckPathExists = True
            ' A default name is proposed only when the profiles folder setting is non-empty, e.g.
            ' "Job.qdv" becomes "Job.pdf".
            If MatchingEstimate.MyAPI.MainSettings.DirProfiles <> "" Then
                dlg.RestoreDirectory = True
                dlg.FileName = Replace(System.IO.Path.GetFileName(_clReport.estimate.FullPathOnDisk), ".qdv", ".pdf")
            End If
            If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK _
                And dlg.FileName <> "" Then
                ' Any existing file at the chosen path is removed once the print checks pass.
                ' File.Delete does nothing when the file is absent.
                Me.SaveAsFile = dlg.FileName
                ' Reuses the print checks; the DialogResult they leave shows whether the checks
                ' passed.
                btnPrint_Click(sender, e)
                If Me.DialogResult = DialogResult.OK Then
                    System.IO.File.Delete(dlg.FileName)
                Else
                    ' Cleared so a caller never sees a path after a failed check.
                    Me.SaveAsFile = ""
                End If
                Exit Sub
            End If
        Catch ex As Exception
            ' Any error closes the dialog as cancelled after the error is reported.
            Me.DialogResult = DialogResult.Cancel
            MyError(ex, True)
            Me.Close()
        End Try
    End Sub
End Class
End Namespace
