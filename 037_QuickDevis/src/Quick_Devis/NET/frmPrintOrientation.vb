' Lets the user choose portrait or landscape and then print or preview whichever view the owning
' estimate form reports as active. Both buttons ask the estimate form for its current view code
' and send the request to that view's print component, passing only whether landscape is checked.
' Captions come from localized resources when the form loads.
Namespace Quick_Devis.NET
Public Class frmPrintOrientation

#Region "Instance Variables"
    ''' <summary>
    ''' Owning estimate form, set in the constructor. Both button handlers read its current view and
    ''' its print components, so it must be set before either button is clicked.
    ''' </summary>
    Dim m_frmEstimate As frmEstimate
#End Region


#Region "Constructor"
    Public Sub New(ByVal _frmEstimate As frmEstimate)
        ' Le constructeur initialise le design de la forme
        InitializeComponent()
        m_frmEstimate = _frmEstimate
    End Sub
#End Region


#Region "Print Button Click"
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        ' Any view code other than the five listed falls through with no action. The dialog is not
        ' closed after printing, so the user closes it with Cancel.
        Select Case m_frmEstimate.WhereAmI(False, False)
            Case "C2"   'Minute
                ' Only the landscape button is read, so False means portrait.
                m_frmEstimate.clWBSMinutes.Print(rbLandscape.Checked)

            Case "M"    'Minutes

                m_frmEstimate.clMinutes.Print(rbLandscape.Checked)

            Case "N"    'Nomenclature
                m_frmEstimate.clNomen.Print(rbLandscape.Checked)

            Case "P2"   'Gantt
                m_frmEstimate.clGantt.Print(rbLandscape.Checked)

            Case "O"    'Overhead
                m_frmEstimate.clOverhead.Print(rbLandscape.Checked)

        End Select
    End Sub

#End Region

#Region "Cancel Button Click"
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

#End Region

#Region "Print Preview Button Click"
    Private Sub btnPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintPreview.Click
        ' Uses the same dispatch as the Print button, so a new view needs a case in both Select
        ' blocks.
        Select Case m_frmEstimate.WhereAmI(False, False)
            Case "C2"   'Minute
                m_frmEstimate.clWBSMinutes.PrintPreview(rbLandscape.Checked)
            Case "M"    'Minutes
                m_frmEstimate.clMinutes.PrintPreview(rbLandscape.Checked)
            Case "N"    'Nomenclature
                m_frmEstimate.clNomen.PrintPreview(rbLandscape.Checked)
            Case "P2"   'Gantt
                m_frmEstimate.clGantt.PrintPreview(rbLandscape.Checked)
            Case "O"    'Overhead
                m_frmEstimate.clOverhead.PrintPreview(rbLandscape.Checked)

        End Select
    End Sub

#End Region

#Region "Print Orientation Load"
    Private Sub frmPrintOrientation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs at load, so these resource strings replace any captions set in the designer.
        Localize()

    End Sub
#End Region

#Region "Function Localize"
    Private Sub Localize()
        Me.Text = My.Resources.Resources.PrintOrientation_Caption
        rbPortrait.Text = My.Resources.Resources.PrintOrientation_PrintPortrait
        rbLandscape.Text = My.Resources.Resources.PrintOrientation_PrintLandscape
        btnPrint.Text = My.Resources.Resources.General_Print
        btnPrintPreview.Text = My.Resources.Resources.General_Preview
        btnCancel.Text = My.Resources.Resources.General_Cancel
    End Sub
#End Region
End Class
End Namespace
