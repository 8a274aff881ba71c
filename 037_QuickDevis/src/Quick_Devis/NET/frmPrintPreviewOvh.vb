' Hosts a print-preview control for a report given to the constructor. Load passes the report to
' the control and disables its print-current button. Disposing the form also disposes the control.
Imports System.Windows.Forms
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.Drawing.Printing
Imports QDV_Shared_classes
Imports LorsaTro.Common

Namespace Quick_Devis.NET
Public Class frmPrintPreviewOvh

    Dim currentReport As clReportsBase

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The report is stored here and handed to the preview control only in Load.
    ''' </summary>
    Public Sub New(ByVal clReport As clReportsBase)
        ' Cet appel est requis par le concepteur.
        currentReport = clReport
        InitializeComponent()
    End Sub

    Private Sub frmPrintPreview_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not CtrlPrintPreview1 Is Nothing Then
            CtrlPrintPreview1.Dispose()
        End If
    End Sub

    Private Sub frmPrintPreview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CtrlPrintPreview1.btnPrintCurrent.Enabled = False
        CtrlPrintPreview1.clReport = currentReport
    End Sub

End Class
End Namespace
