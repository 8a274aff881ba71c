' Groups a DbConnection with a table name, columns, primary key, sort column and row-count limit
' that together describe one data source.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Data.Common

Public Structure DatasourceStructure
    Dim Connection As DbConnection
    Dim TableName As String
    Dim Columns As String
    Dim PrimaryKey As String
    Dim SortedColumnName As String
    Dim RowCountLimit As Integer
End Structure
