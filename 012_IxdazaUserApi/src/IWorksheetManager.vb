' Helpers over SpreadsheetGear workbooks: find a native sheet by type, read its row positions and
' overhead information, remove sheets, show headings and gridlines, and convert between column
' letters and positions.
Imports Ixdaza.CommonApi

Public Interface IWorksheetManager

    Function GetNativeWorksheet(ByVal OverheadWorkbook As SpreadsheetGear.IWorkbook, ByVal TypeOfSheet As NativeSheetType, Optional FieldID As String = "") As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Maps each PositionInNativeSheet key to an Integer row.
    ''' </summary>
    Function GetRowPositionsInNativeSheet(ByVal Sheet As SpreadsheetGear.IWorksheet) As Dictionary(Of PositionInNativeSheet, Integer)
    Function GetOverheadSheetInformation(sheet As SpreadsheetGear.IWorksheet) As OverheadSheetInfo
    Sub RemoveSheetsFromWorkbook(workbook As SpreadsheetGear.IWorkbook, sheetsToRemove As IList(Of SpreadsheetGear.IWorksheet))
    Sub ShowHeadingsAndGridlines(ByVal wbook As SpreadsheetGear.IWorkbook)
    Function GetColumnLettersFromPosition(columnPosition As Integer) As String
    Function GetColumnPositionFromLetters(columnLetters As String) As Integer
End Interface
