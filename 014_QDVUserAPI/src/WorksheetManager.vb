' Locates and inspects native sheets inside an overhead workbook, identifying each sheet by the
' marker text in cell IV2 and, for field-specific sheets, by IV4. GetNativeWorksheet maps a sheet
' type to its marker and returns the first matching non-template sheet.
' GetRowPositionsInNativeSheet then scans column IV of such a sheet for the total rows that bound
' the core estimate, overhead task and optional areas. GetOverheadSheetInformation classifies any
' sheet as native, custom or built from scratch from IV2 and IV3. The remaining members copy,
' clean, unprotect and display workbooks, and convert between column letters and positions through
' a shared utility.
Imports System.Globalization
Imports SpreadsheetGear
Imports Ixdaza.UserApi
Imports QDVAPIFunctions
Imports System.Windows.Forms
Imports QDVPlanner
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Advanced
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Windows.Forms
Imports LorsaTro.Common

''' <summary>
''' Holds no fields; every member works only on the workbook or sheet passed in, so one instance can
''' serve any estimate.
''' </summary>
Friend Class WorksheetManager
    Implements IWorksheetManager

    ''' <summary>
    ''' al function will return the sheet from Estimate
    ''' corresponding to the Param.
    ''' </summary>
    ''' <param name="TypeOfSheet"></param>
    ''' <returns>return a Worksheet</returns>
    Public Function GetNativeWorksheet(ByVal OverheadWorkbook As IWorkbook, ByVal TypeOfSheet As Ixdaza.UserApi.NativeSheetType, Optional ByVal FieldID As String = "") As IWorksheet Implements IWorksheetManager.GetNativeWorksheet
        ' searchForSpecial marks the types for which FieldID is ignored, so the first non-template
        ' sheet carrying the marker is returned.
        Dim searchID As String = ""
        Dim searchForSpecial As Boolean = False

        Select Case TypeOfSheet
            Case Ixdaza.UserApi.NativeSheetType.SUMMARY
                searchID = "SUMMARY"
                searchForSpecial = True
            Case Ixdaza.UserApi.NativeSheetType.CURRENCIES
                searchID = "CURRENCIES"
                searchForSpecial = True
            Case Ixdaza.UserApi.NativeSheetType.MATERIAL
                searchID = "MATERIAL"
            Case Ixdaza.UserApi.NativeSheetType.WORKFORCE
                searchID = "WORKFORCE"
            Case Ixdaza.UserApi.NativeSheetType.TIMEFRAMEM
                searchID = "TIMEFRAMEM"
            Case Ixdaza.UserApi.NativeSheetType.TIMEFRAMEW
                searchID = "TIMEFRAMEW"
            Case Ixdaza.UserApi.NativeSheetType.FAMILIES
                searchID = "FAMILIES"
                searchForSpecial = True
            Case Ixdaza.UserApi.NativeSheetType.PLANNER
                searchID = "PLANNER"
                searchForSpecial = True
            Case Ixdaza.UserApi.NativeSheetType.CASHDATA
                searchID = "CASHDATA"
            Case Ixdaza.UserApi.NativeSheetType.MANUFACTURERS
                searchID = "MANUFACTURERS"
                searchForSpecial = True
            Case Ixdaza.UserApi.NativeSheetType.SUPPLIERS
                searchID = "SUPPLIERS"
                searchForSpecial = True
            Case Ixdaza.UserApi.NativeSheetType.USERDEFINEDFIELDS
                searchID = "USER DEFINED FIELDS"
                searchForSpecial = True
            Case Ixdaza.UserApi.NativeSheetType.CUSTOMCOLUMNS
                searchID = "CUSTOM COLUMNS"
                searchForSpecial = True
            Case Ixdaza.UserApi.NativeSheetType.LIST
                searchID = "LIST BOX"
            Case Ixdaza.UserApi.NativeSheetType.NAMES
                searchID = "NAMES"
            Case Ixdaza.UserApi.NativeSheetType.WBS
                searchID = "WBS"
                searchForSpecial = True
            ' Any other type value yields Nothing without scanning the workbook.
            Case Else
                Return Nothing
        End Select

        Dim Result As IWorksheet = Nothing
        ' Sheets are scanned in workbook order and the loop stops at the first match, so when two
        ' sheets share a marker and field the earlier one wins; Nothing comes back if none match.
        For Each CurrentSheet As IWorksheet In OverheadWorkbook.Worksheets
            If CurrentSheet.Cells("IV2").Text = searchID Then
                ' Sheets whose name contains _template in any letter case are skipped, so
                ' 'Material_TEMPLATE' is never returned even when its marker matches.
                If Not CurrentSheet.Name.ToLower.Contains("_Template".ToLower) Then
                    If FieldID = "" OrElse searchForSpecial = True Then
                        Result = CurrentSheet
                        Exit For
                    Else
                        ' For non-special types with a FieldID, IV4 must equal it ignoring case:
                        ' FieldID 'abc' matches IV4 'ABC'.
                        If CurrentSheet.Cells("IV4").Text.ToLower = FieldID.ToLower Then
                            Result = CurrentSheet
                            Exit For
                        End If
                    End If
                End If
            End If
        Next

        Return Result
    End Function

    ''' <summary>
    ''' will return the row position of 
    ''' MATERIAL
    ''' WORKFORCE
    ''' TIMEFRAMEM
    ''' TIMEFRAMEW
    ''' LIST BOX
    ''' FROM OVERHEAD MINUTE
    ''' </summary>
    ''' <returns>return a Dictionnary</returns>
    Public Function GetRowPositionsInNativeSheet(ByVal Sheet As IWorksheet) As Dictionary(Of Ixdaza.UserApi.PositionInNativeSheet, Integer) Implements IWorksheetManager.GetRowPositionsInNativeSheet
        ' Only sheets whose IV2 merge area holds one of these markers are accepted; others, such
        ' as WBS, NAMES or CUSTOM COLUMNS, return Nothing rather than an empty dictionary.
        If Sheet.Range("IV2").MergeArea.Text <> "MATERIAL" AndAlso
           Sheet.Range("IV2").MergeArea.Text <> "WORKFORCE" AndAlso
           Sheet.Range("IV2").MergeArea.Text <> "TIMEFRAMEM" AndAlso
           Sheet.Range("IV2").MergeArea.Text <> "TIMEFRAMEW" AndAlso
           Sheet.Range("IV2").MergeArea.Text <> "LIST BOX" AndAlso
           Sheet.Range("IV2").MergeArea.Text <> "CURRENCIES" AndAlso
           Sheet.Range("IV2").MergeArea.Text <> "FAMILIES" AndAlso
           Sheet.Range("IV2").MergeArea.Text <> "PLANNER" AndAlso
           Sheet.Range("IV2").MergeArea.Text <> "MANUFACTURERS" AndAlso
           Sheet.Range("IV2").MergeArea.Text <> "SUPPLIERS" AndAlso
           Sheet.Range("IV2").MergeArea.Text <> "USER DEFINED FIELDS" Then
            Return Nothing
        End If

        ' the currencies table starts at row 11.
        Dim RowHeader As Integer = 12
        If Sheet.Range("IV2").MergeArea.Text = "CURRENCIES" Then
            RowHeader = 11
        End If

        Dim RowCoreEstimate As Integer = 0
        Dim RowOverheadTasks As Integer = 0
        Dim RowOptionalAreas As Integer = 0

        ' The scan starts one row above RowHeader in zero-based indices (index 11 when RowHeader
        ' is 12), and Cells(i, 255) is column IV, the same column that holds the sheet marker.
        For i As Integer = RowHeader - 1 To Sheet.UsedRange.RowCount - 1
            ' The loop never exits early, so each marker keeps the last row where it appears; a
            ' marker that is never found leaves its position at 0.
            If Sheet.Cells(i, 255).Text = "TOTAL CORE ESTIMATE" Then
                RowCoreEstimate = i
                Continue For
            ElseIf Sheet.Cells(i, 255).Text = "TOTAL OVERHEAD TASK" Then
                RowOverheadTasks = i
                Continue For
            ElseIf Sheet.Cells(i, 255).Text = "TOTAL OPTIONAL AREA" Then
                RowOptionalAreas = i
            End If
        Next

        ' FirstHeader is returned as RowHeader itself, while the other entries are scan indices
        ' offset by two rows: a core total at index 40 gives 38, 40 and 42. A missing marker
        ' yields -2, 0 and 2.
        Return New Dictionary(Of PositionInNativeSheet, Integer) From {
            {PositionInNativeSheet.FirstHeader, RowHeader},
            {PositionInNativeSheet.BeforeStartCoreEstimate, RowCoreEstimate - 2},
            {PositionInNativeSheet.StartCoreEstimate, RowCoreEstimate},
            {PositionInNativeSheet.AfterStartCoreEstimate, RowCoreEstimate + 2},
            {PositionInNativeSheet.BeforeEndOverheadTask, RowOverheadTasks - 2},
            {PositionInNativeSheet.EndOverheadTask, RowOverheadTasks},
            {PositionInNativeSheet.AfterEndOverheadTask, RowOverheadTasks + 2},
            {PositionInNativeSheet.BeforeEndOptionalArea, RowOptionalAreas - 2},
            {PositionInNativeSheet.EndOptionalArea, RowOptionalAreas}
        }
    End Function

    Public Function GetOverheadSheetInformation(sheet As IWorksheet) _
    As Ixdaza.UserApi.OverheadSheetInfo Implements IWorksheetManager.GetOverheadSheetInformation


        Try
            ' The marker is trimmed and upper-cased, so ' material ' is read as MATERIAL.
            Dim CellContainingID As String = sheet.Range("IV2").Cells.Text.Trim.ToUpper

            Dim wbSKind As Ixdaza.UserApi.SheetKind
            If CellContainingID <> "" Then
                ' If the cell containing the ID is not empty, we might be either in native, user fields art or dev only 
                If sheet.Range("IV3").Cells.Text.Trim.ToUpper = "NATIVE" Then
                    wbSKind = Ixdaza.UserApi.SheetKind.Native
                Else
                    wbSKind = Ixdaza.UserApi.SheetKind.Custom
                End If
            Else
                ' .. or we are in the definition of a dev only 
                CellContainingID = sheet.Name
                ' Without an ID in IV2, the sheet name becomes the identifier.
                wbSKind = Ixdaza.UserApi.SheetKind.BuiltFromScratch
            End If

            ' SheetIdentification is always the sheet name, even when CellContainingID already
            ' holds the same name.
            Dim SheetIdentification = sheet.Name

            Return New Ixdaza.UserApi.OverheadSheetInfo(sheet, CellContainingID, SheetIdentification, wbSKind)
        Catch ex As Exception
            ' Any failure while reading the cells is rethrown as an IxdazaApiException tagged
            ' ProblemInOverheadWorkbook, with the original exception kept as the inner one.
            Throw New Ixdaza.UserApi.IxdazaApiException(ex.Message, ErrorIDs.ProblemInOverheadWorkbook, ex)
        End Try
    End Function

    ''' <summary>
    ''' Removes the sheets from workbook.
    ''' </summary>
    ''' <param name="workbook">The workbook.</param>
    ''' <param name="sheetsToRemove">The sheets to remove.</param>
    ''' <remarks></remarks>
    Public Sub RemoveSheetsFromWorkbook(ByVal workbook As IWorkbook, ByVal sheetsToRemove As System.Collections.Generic.IList(Of SpreadsheetGear.IWorksheet)) Implements IWorksheetManager.RemoveSheetsFromWorkbook

        ' Kept sheets are first pasted onto themselves as values, turning every formula into its
        ' current result, so nothing left in the workbook still computes from the sheets about to
        ' be deleted.
        For Each sheet As IWorksheet In workbook.Worksheets
            'Resolve clear of defined named error
            If Not sheetsToRemove.Contains(sheet) Then
                'clear all the cells of the worksheet, except the named cells.
                sheet.Cells.Copy(sheet.Cells, PasteType.Values, PasteOperation.None, False, False)
            End If
        Next

        ' delete unwanted sheets
        For Each sheet As IWorksheet In sheetsToRemove
            ' Sheets in the list that belong to another workbook are skipped rather than deleted.
            If sheet.Workbook Is workbook Then
                sheet.Delete()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Produces an independent copy by saving the source to a byte array and reopening it in a
    ''' fresh workbook set; any format other than ExcelOOXML_XLSX is saved in the older Excel
    ''' 97-2003 binary format.
    ''' </summary>
    Public Shared Function CopyWorkbook(ByVal SourceWorkbook As IWorkbook, ByVal fileFormat As Ixdaza.UserApi.WorkbookFileFormat) As IWorkbook
        Dim Output As IWorkbook

        Dim WkBookArray As Byte()
        If (fileFormat = Ixdaza.UserApi.WorkbookFileFormat.ExcelOOXML_XLSX) Then
            WkBookArray = SourceWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        Else
            WkBookArray = SourceWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.Excel8)
        End If

        ' The new set uses the current thread's culture, so the copy follows the caller's locale,
        ' and a full calculation refreshes every formula before the copy is returned.
        Dim workbookSet As IWorkbookSet = Factory.GetWorkbookSet(New System.Globalization.CultureInfo(System.Threading.Thread.CurrentThread.CurrentCulture.Name))
        Output = workbookSet.Workbooks.OpenFromMemory(WkBookArray)
        workbookSet.CalculateFull()

        Return Output
    End Function

    ''' <summary>
    ''' Shows the headings and gridlines.
    ''' </summary>
    ''' <param name="wbook">The wbook.</param>
    Public Sub ShowHeadingsAndGridlines(ByVal wbook As IWorkbook) Implements IWorksheetManager.ShowHeadingsAndGridlines
        ' Turns on the sheet tabs and both scroll bars for the workbook window, then headings and
        ' gridlines on every worksheet.
        wbook.WindowInfo.DisplayWorkbookTabs = True
        wbook.WindowInfo.DisplayHorizontalScrollBar = True
        wbook.WindowInfo.DisplayVerticalScrollBar = True

        For sheetPosition As Integer = 0 To wbook.Worksheets.Count - 1
            wbook.Worksheets(sheetPosition).WindowInfo.DisplayHeadings = True
            wbook.Worksheets(sheetPosition).WindowInfo.DisplayGridlines = True
        Next
    End Sub

    Public Function GetColumnLettersFromPosition(ByVal columnPosition As Integer) As String Implements IWorksheetManager.GetColumnLettersFromPosition
        ' Both conversions are delegated to CommonUtility, so these two methods share its
        ' numbering convention and stay inverse only as far as it does.
        Return LorsaTro.Common.CommonUtility.GetSpreadsheetLetters(columnPosition)
    End Function

    Public Function GetColumnPositionFromLetters(ByVal columnLetters As String) As Integer Implements IWorksheetManager.GetColumnPositionFromLetters
        Return LorsaTro.Common.CommonUtility.GetColumnAsNumber(columnLetters)
    End Function

    ''' <summary>
    ''' Unprotects the workbook.
    ''' </summary>
    ''' <param name="wbook">The wbook.</param>
    Public Shared Sub UnprotectWorkbook(ByVal wbook As IWorkbook)
        ' A Nothing workbook is ignored. Each sheet is first unprotected with an empty password;
        ' if that throws, a second attempt uses a fixed password, and a failure there propagates
        ' to the caller and stops the loop.
        If wbook IsNot Nothing Then
            For Each wsheet As IWorksheet In wbook.Worksheets
                Try
                    wsheet.Unprotect("")
                Catch
                    wsheet.Unprotect("<SHEET_PROTECTION_PASSWORD>")
                End Try
            Next
        End If

    End Sub

End Class
