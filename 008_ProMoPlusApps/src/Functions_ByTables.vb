' Shared data-access helpers that all read the global connection manager held in PMGlobal, so
' PMGlobal.MasterConMgr must be set before any of them is called. PrepareFieldName turns a field
' expression into SQL qualified with a table alias. The CommandAddParameter overloads rewrite "?"
' placeholders to the provider's prefix and bind values under matching parameter names.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports ProMoPlus.Common
Imports System.ComponentModel
Module Module1
	Public Const C_FORMS_TREENODE = "System.Windows.Forms.TreeNode"
	Public Const C_FORMS_DATAGRID = "ColumnDragDataGrid.ColumnDragDataGrid"

    Friend Sub ConnectionClose()
        PMGlobal.MasterConMgr.CloseConnection(False)
    End Sub

    Public ReadOnly Property PMDesc() As PMDescriptor
        Get
            Return PMGlobal.PMDesc
        End Get
    End Property

    Public ReadOnly Property MasterConMgr As LorsaTro.Data.ConnectionManager
        Get
            Return PMGlobal.MasterConMgr
        End Get
    End Property

    ''' <summary>
    ''' Lowercases the field and qualifies it with the alias. For example, "Person.Name" with table
    ''' "Person" and alias "p" becomes "p.name", and plain "Name" also becomes "p.name".
    ''' </summary>
    Public Function PrepareFieldName(ByVal field As String, ByVal table As String, ByVal tblAlias As String) As String
        Dim result As String = field.Trim.ToLower

        ' On SQL Server, concat(a,b) is rewritten as "a + b". Substring(7, 11 - 8) takes the three
        ' characters "a,b" between "concat(" and the closing parenthesis.
        If PMGlobal.MasterConMgr.Provider = LorsaTro.Data.EProvider.SQLServer AndAlso field Like "concat(*,*)" Then
            result = result.Substring(7, field.Length - 8).Replace(",", " + ")
        End If
        result = result.Replace("&", " + ").Replace("""", "'").Replace(table.ToLower & ".", tblAlias & ".").Replace("[", "").Replace("]", "")

        ' Concat expressions stay unqualified because they may hold several columns, and a leading
        ' alias is added only once.
        If Not result.StartsWith(tblAlias & ".", StringComparison.OrdinalIgnoreCase) AndAlso Not field Like "concat(*,*)" Then
            result = tblAlias & "." & result
        End If
        Return result
    End Function

	Public Sub CommandAddParameter(ByVal cmd As DbCommand, ByVal key As String, ByVal value As Object)
		' Every "?" in the command text becomes the provider prefix, so placeholders and parameter
		' names stay in step.
		cmd.CommandText = cmd.CommandText.Replace("?", PMGlobal.MasterConMgr.ParameterPrefix)
		Dim par As String = PMGlobal.MasterConMgr.ParameterPrefix & key.Replace("?", "")
		' When the name is already bound, only the value changes, so repeated calls reuse one
		' parameter.
		If Not cmd.Parameters.Contains(par) Then
			Dim parameter As DbParameter
			parameter = cmd.CreateParameter
			parameter.ParameterName = par
			parameter.Value = value
			cmd.Parameters.Add(parameter)
		Else
			cmd.Parameters(par).Value = value
		End If
	End Sub

	Public Sub CommandAddParameter(ByVal cmd As DbCommand, ByVal key As String, ByVal value As Object, ByVal type As System.Data.DbType)
		cmd.CommandText = cmd.CommandText.Replace("?", PMGlobal.MasterConMgr.ParameterPrefix)
		Dim par As String = PMGlobal.MasterConMgr.ParameterPrefix & key.Replace("?", "")

		' On an existing parameter only the value is replaced, and its DbType stays as first set.
		If Not cmd.Parameters.Contains(par) Then
			Dim parameter As DbParameter
			parameter = cmd.CreateParameter
			parameter.ParameterName = par
			parameter.Value = value
			parameter.DbType = type
			cmd.Parameters.Add(parameter)
		Else
			cmd.Parameters(par).Value = value
		End If
	End Sub

	Public Sub ReviewCommand(ByVal cmd As DbCommand)
		For Each value As DbParameter In cmd.Parameters
		Next
	End Sub

End Module

''' <summary>
''' Process-wide shared state that the module's helpers read on every call.
''' </summary>
Public Class PMGlobal
	Public Shared PMDesc As PMDescriptor
	Public Shared Property MasterConMgr As LorsaTro.Data.ConnectionManager
    Public Shared Property SlaveConMgr As LorsaTro.Data.ConnectionManager
End Class
