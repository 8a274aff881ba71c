Namespace Quick_Devis.NET
''' <summary>
''' Picks the branch the links are generated in (frmGenerateLinks): the tree of the estimate as the
''' nomenclatures' branch picker shows it, with its selected task and text.
''' </summary>
Public Class frmTreeViewLinks
    Inherits frmTreeViewNomen

    Public Sub New(ByVal frmestimate As frmEstimate)
        MyBase.New(frmestimate)
        Me.Name = "frmTreeViewLinks"
        Me.Text = My.Resources.Resources.TreeViewLinks_Caption
    End Sub
End Class
End Namespace
