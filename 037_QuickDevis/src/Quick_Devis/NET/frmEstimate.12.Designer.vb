Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form
End Class

End Namespace
