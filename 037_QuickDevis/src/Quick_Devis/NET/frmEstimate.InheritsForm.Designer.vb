Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form
End Class

End Namespace
