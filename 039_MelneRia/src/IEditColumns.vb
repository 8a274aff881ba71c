' Declares the column-editing contract: queries returning string-keyed sorted lists of all and
' invisible columns and sets of fields, plus a map from names to QDAPI.ColumnDefiner, and commands
' to insert, remove or cut, paste, move, reset formats and titles, set width, and save or load
' layouts.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Collections.Generic
Imports Microsoft.Office.Interop.Word
Public Interface IEditColumns
    Function GetAllColumns() As SortedList(Of String, String)
    Function GetAllSetOfFields() As SortedList(Of String, String)
    Function GetInvisibleColumns() As SortedList(Of String, String)
    Function GetInvisibleSetOfFields() As SortedList(Of String, String)
    Function GetColumnDefinitionMap() As Dictionary(Of String, QDAPI.ColumnDefiner)
    Sub ColumnsInsert(ByVal Columns() As String)
    Sub ColumnsRemove(ByVal cut As Boolean)
    Sub ColumnsPaste()
    Sub ColumnsLeft()
    Sub ColumnsRight()
    Sub ColumnsDefaultFormat()
    Sub ColumnsDefaultTitles()
    Sub ColumnWidth()
    Sub ColumnsSaveLayout()
    Sub ColumnsLoadLayout()
End Interface
