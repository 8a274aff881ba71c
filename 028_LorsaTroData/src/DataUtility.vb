' Static helpers for ADO.NET work that share no state and can be called in any order. They close
' connections and readers and roll back transactions, catching any exception and passing it to
' CommonUtility.HandleGeneralError. They also quote text as SQL literals, turn DBNull reader
' values into Nothing or defaults, and split a script into batches on GO lines. The SqlClient
' import is included only when TARGET_DB is not "SYBASE".
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports LorsaTro.Common

#If TARGET_DB <> "SYBASE" Then
Imports System.Data.SqlClient
#End If

Public Class DataUtility
    ''' <summary>
    ''' Closes only a connection that is not Nothing and not already Closed, so a second call does
    ''' nothing; an exception from Close is caught and passed to the general error handler.
    ''' </summary>
    <SuppressMessage("Microsoft.Naming", "CA1726")>
    Public Shared Sub CloseConnection(con As DbConnection)
        Try
            ' for .NET 3.5 backward compatibility: use int type casting
            If con IsNot Nothing AndAlso CInt(con.State) <> CInt(ConnectionState.Closed) Then con.Close()
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, False, "CloseConnection")
        End Try
    End Sub

    ''' <summary>
    ''' Any state other than Open leads to Open being called; con must not be Nothing.
    ''' </summary>
    Public Shared Sub OpenConnection(ByVal con As IDbConnection)
        If con.State <> ConnectionState.Open Then con.Open()
    End Sub

    Public Shared Sub CloseReader(reader As IDataReader)
        Try
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, False, "CloseReader")
        End Try
    End Sub

    Public Shared Sub SafeTranRollback(tran As IDbTransaction)
        Try
            If tran IsNot Nothing Then
                tran.Rollback()
            End If
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Doubles each embedded quote inside single quotes, so it's becomes 'it''s'; Nothing and the
    ''' empty string both give ''.
    ''' </summary>
    Public Shared Function SQLString(str As String) As String
        If String.IsNullOrEmpty(str) Then Return "''"
        Return String.Format("'{0}'", str.Replace("'", "''"))
    End Function

    Public Shared Function SQLString(num As Integer) As String
        Return SQLString(CType(num, String))
    End Function

    Public Shared Function GetReaderValue(reader As DbDataReader, ordinal As Integer) As Object
        Dim value As Object = reader.GetValue(ordinal)

        If Not IsDBNull(value) Then
            Return (value)
        End If
        Return Nothing
    End Function

    Public Shared Function GetReaderValue(reader As DbDataReader, columnName As String) As Object
        Dim value As Object = reader.GetValue(reader.GetOrdinal(columnName))
        If Not IsDBNull(value) Then
            Return (value)
        End If
        Return Nothing
    End Function

    Public Shared Function GetReaderString(reader As DbDataReader, columnName As String) As String
        Dim value As Object = reader.GetValue(reader.GetOrdinal(columnName))
        Return CStr(If(IsDBNull(value), Nothing, value))
    End Function

    ''' <summary>
    ''' CInt of Nothing is 0, so a DBNull column reads as 0, the same as a stored zero.
    ''' </summary>
    Public Shared Function GetReaderInteger(reader As DbDataReader, columnName As String) As Integer
        Dim value As Object = reader.GetValue(reader.GetOrdinal(columnName))
        Return CInt(If(IsDBNull(value), Nothing, value))
    End Function

    Public Shared Function ParseSqlStatementBatch(sqlStatementBatch As String) As String()
        Dim batches As String()
        ' Multiline makes ^ and $ match at each line, and $ matches before \n, so \r? lets CRLF
        ' text match; a line holding only GO in any case, with optional spaces, separates batches.
        ' "A\r\nGO\r\nB" splits into "A\r\n" and "\nB", and a GO as the very first line gives an
        ' empty first piece.
        Dim expression As New Regex("^\s*GO\s*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        batches = expression.Split(sqlStatementBatch)
        Return batches
    End Function

    ''' <summary>
    ''' Returns the default value according to the data format
    ''' </summary>
    ''' <param name="fieldFormat">Data Format</param>
    ''' <param name="value">Dataformat value to check</param>
    ''' <returns>Defaule database values</returns>
    ''' <remarks></remarks>
    Public Shared Function GetValue(fieldFormat As String, value As Object) As Object
        Dim returnValue As Object
        ' DBNull and Nothing both fall back: a fieldFormat containing "string" in any case gives
        ' "", any other format gives Integer 0; fieldFormat is read only here and must then not be
        ' Nothing.
        If TypeOf value Is DBNull OrElse value Is Nothing Then
            If fieldFormat.ToLowerInvariant().Contains("string") Then
                returnValue = ""
            Else
                returnValue = 0
            End If
        Else
            returnValue = value
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Retourne la valeur par défaut du paramêtre pCellValue s'il est null ou vide
    ''' </summary>
    ''' <param name="pCellValue"></param>
    ''' <param name="pDefaultValue"></param>
    ''' <returns>pCellValue OR default value</returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough()>
    Public Shared Function GetDftValueIfNull(ByVal pCellValue As Object,
                                             Optional ByVal pDefaultValue As String = "") As String
        ' Any other value is converted to String on return, so 12 gives "12"; an empty string is
        ' returned as is, not replaced.
        Return If(IsDBNull(pCellValue) OrElse pCellValue Is Nothing, pDefaultValue, pCellValue)
    End Function

    ''' <summary>
    ''' Return a string to user
    ''' </summary>
    ''' <param name="provider">database</param>
    ''' <param name="dbString">string to return</param>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public Shared Function GetUserString(provider As EProvider, dbString As String) As String
        ' Only the exact one-space string from Oracle becomes ""; two spaces or other providers
        ' pass through unchanged.
        If provider = EProvider.Oracle AndAlso dbString = " " Then
            Return ""
        Else
            Return dbString
        End If
    End Function

    ''' <summary>
    ''' Returns a filtered name
    ''' </summary>
    ''' <param name="name">The name whom will be filter</param>
    ''' <returns>Filtered name</returns>
    ''' <remarks></remarks>
    Public Shared Function GetSafeName(name As String)
        ' Nothing becomes "", and every hyphen, semicolon and apostrophe is removed, so "a-b;c'd"
        ' gives "abcd".
        Return If(name, "").Replace("-", "").Replace(";", "").Replace("'", "")
    End Function
End Class
