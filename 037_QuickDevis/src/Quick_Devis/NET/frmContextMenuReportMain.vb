' Supplies a right-click menu for the report's wbView control, with items that forward to the
' clReports instance given at construction. AttachContextMenu installs the menu and copies two
' items' enabled state from the Elegant.Ui application commands. DetachContextMenu removes it. The
' page-break items call the report's _Executed handlers with Nothing as both arguments.
Namespace Quick_Devis.NET
Public Class frmContextMenuReportMain

  Private clReport As clReports
  ' A partir d'un modèle, et de la class Reports associée
  Sub New(clReport As clReports)

    ' The report is stored before InitializeComponent runs, so it is already set when the menu's
    ' handlers are wired.
    Me.clReport = clReport

    ' Cet appel est requis par le concepteur.
    InitializeComponent()


    ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

  End Sub

  Sub AttachContextMenu()

    clReport.wbView.ContextMenuStrip = ContextMenuHeader
    ' Enabled state is read only when the menu is attached, so later changes to these commands
    ' show only after AttachContextMenu runs again.
    PasteNameToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.PasteName.Enabled
    NameManagerToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.ManageNames.Enabled

  End Sub

  Sub DetachContextMenu()

    ' This clears whatever menu wbView holds at the time, even if it was not set by this form.
    clReport.wbView.ContextMenuStrip = Nothing

  End Sub

  Private Sub PasteNameToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteNameToolStripMenuItem.Click

    clReport.PasteName()

  End Sub

  Private Sub NameManagerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NameManagerToolStripMenuItem.Click

    clReport.ManageNames()

  End Sub

  Private Sub InsertPagebreakToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertPagebreakToolStripMenuItem.Click

    clReport.ReportAddPageBreak_Executed(Nothing, Nothing)

  End Sub

  Private Sub RemovePagebreakToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemovePagebreakToolStripMenuItem.Click

    clReport.ReportRemovePageBreak_Executed(Nothing, Nothing)

  End Sub

  Private Sub RemoveAllPageBreaksToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveAllPageBreaksToolStripMenuItem.Click

    clReport.ReportRemoveAllPageBreaks_Executed(Nothing, Nothing)

  End Sub

End Class
End Namespace
