Imports System.Runtime.CompilerServices

''' <summary>
''' Helpers the callers import as a module: SQL literals and adding a parameter to any command.
''' </summary>
Public Module DataFunctions

    ''' <summary>
    ''' The quoted SQL literal of a string (see DataUtility.SQLString).
    ''' </summary>
    Public Function SQLString(str As String) As String
        Return DataUtility.SQLString(str)
    End Function

    ''' <summary>
    ''' Adds a parameter of the given type and value to the command and returns it.
    ''' </summary>
    <Extension>
    Public Function AddParameter(cmd As IDbCommand, parName As String, dbType As DbType, parValue As Object) As IDbDataParameter
        Dim p As IDbDataParameter = cmd.CreateParameter()
        p.ParameterName = parName
        p.DbType = dbType
        p.Value = If(parValue, DBNull.Value)
        cmd.Parameters.Add(p)
        Return p
    End Function

End Module
