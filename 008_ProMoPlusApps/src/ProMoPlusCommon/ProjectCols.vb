Namespace Global.ProMoPlus.Common.Server

    ''' <summary>
    ''' Names of the columns every ProMo+ table holds besides its own ones.
    ''' </summary>
    Public NotInheritable Class ProjectCols
        Public Const creationdate As String = "creationdate"
        Public Const lastchgdate As String = "lastchgdate"
        Public Const lastchguser As String = "lastchguser"
    End Class

End Namespace
