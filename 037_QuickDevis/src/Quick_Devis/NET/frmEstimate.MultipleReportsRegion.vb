Namespace Quick_Devis.NET
    Partial Public Class frmEstimate

#Region "Multiple Reports"

#End Region

    End Class
End Namespace
