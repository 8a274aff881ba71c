Public Class PMTable
	Public ReadOnly TableName As String
	Public ShownFieldName As String

	Public ReadOnly Image As String

	Public DisplayRequest As String
	Public ReportRequest As String
	Public DisplayRequestWithoutTree As String
	Public ReadOnly IsInternalTable As Boolean = False
	Public ReadOnly IsVirtualTable As Boolean
	Public UseAutoNumbering As Boolean

	''' <summary>
	''' Holds the list of NuGroupNames linked to this table.
	''' I.e. Material table, and Material Grouping group.
	''' </summary>
	Public NTGroupNames As String()
	Public Sub New(name As String, natLang As String, iconName As String, internalTable As Boolean)
		TableName = name
		' A null native-language name falls back to the table name, so ShownFieldName is never
		' null for a non-null name.
		ShownFieldName = If(natLang, name)
		Image = iconName
		IsInternalTable = internalTable
		' Only a table named exactly "ntaccount" is virtual; the comparison is case-sensitive.
		IsVirtualTable = (name = "ntaccount")
	End Sub

	Public Overrides Function ToString() As String
		Return $"{TableName} ({ShownFieldName})"
	End Function
End Class
