Namespace Quick_Devis.NET
Partial Public MustInherit Class clReports

    ''' <summary>
    ''' Reads the columns of the report sheets (their fields, the columns hidden from the user) into
    ''' the tables the filling and the editing of the report use; each kind of report has its own.
    ''' </summary>
    Protected MustOverride Sub FillColumnTables() Implements ISpecialCommands.FillColumnTables

End Class
End Namespace
