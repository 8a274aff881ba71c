Namespace Quick_Devis.NET
Partial Class frmExcelMacrosSettings
    Inherits System.Windows.Forms.Form

End Class
End Namespace
