' Holds a WBS workbook and value views of its condensed and expanded sheets; all three stay
' Nothing until assigned.
Option Strict On
Option Explicit On

Imports SpreadsheetGear


Class WbsSheets
    Public Property _WBSWorkbook As IWorkbook = Nothing
    Public Property _WBSCondensedSheet As SpreadsheetGear.Advanced.Cells.IValues = Nothing
    Public Property _WBSExpandedSheet As SpreadsheetGear.Advanced.Cells.IValues = Nothing

End Class
