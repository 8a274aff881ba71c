Namespace Quick_Devis.NET
Partial Public Class clEstimateHandler

    ''' <summary>
    ''' The set of fields a column of the minutes belongs to ("" for a column of no set), as the
    ''' consistency check of an opened estimate compares the formulas of the sets' columns.
    ''' </summary>
    Private Function FindReferenceField(ColumnDefinition As QDAPI.ColumnDefiner) As String
        If ColumnDefinition Is Nothing Then Return ""
        Return If(ColumnDefinition.SetOfFields, "").Trim
    End Function

End Class
End Namespace
