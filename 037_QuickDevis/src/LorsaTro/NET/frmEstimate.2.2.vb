Namespace LorsaTro.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form

End Class
End Namespace
