' Declares a public class in Quick_Devis.NET whose body holds no members.
Namespace Quick_Devis.NET
Public Class frmFeedBaseFromEstimates

End Class
End Namespace
