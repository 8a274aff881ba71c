' Declares the frmProgress form class in this namespace, with no members of its own here.
Namespace Quick_Devis.NET
Public Class frmProgress
End Class
End Namespace
