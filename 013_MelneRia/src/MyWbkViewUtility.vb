' Turns clipboard content into row-by-column string grids of cell values and comments, and looks
' up translated tag text from resources. When a data object is given, its plain text is split into
' cells at tabs and line feeds. When none is given, paste-special commands run on a temporary
' workbook, and its used range is read back cell by cell. Both paths return a ClipBoardData whose
' row and column counts match its arrays.
Imports SpreadsheetGear
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Windows.Forms
Imports LorsaTro.Common

Public Class MyWbkViewUtility

    ''' <summary>
    ''' Pastes into a throwaway workbook at (destRow, destCol), then reads back each cell's formula
    ''' text, or its display text for date-like numbers, along with its comment text.
    ''' </summary>
    Private Shared Function EvaluateClipBoardText(destRow As Integer, destCol As Integer, ReturnNoFormulas As Boolean, CheckForDates As Boolean) As ClipBoardData

        ' Using the current thread's culture keeps number and date text consistent with the user's
        ' regional settings.
        Dim iWbk As IWorkbook = SpreadsheetGear.Factory.GetWorkbook(New Globalization.CultureInfo(Threading.Thread.CurrentThread.CurrentCulture.Name))
        Dim iSht As IWorksheet = iWbk.ActiveWorksheet
        ' With background calculation off, recalculation runs on this thread rather than alongside
        ' the cell reads below.
        iWbk.WorkbookSet.BackgroundCalculation = False
        Dim wbkView As New WorkbookView
        wbkView.ActiveWorkbookSet = iWbk.WorkbookSet

        Dim CommandManager As New MyCommandmanager(iWbk.WorkbookSet)

        Dim pasteSpecialCommand As New MyPasteSpecialCommand(iSht.Cells(destRow, destCol), PasteType.Values, PasteOperation.None, False, False)
        CommandManager.Execute(pasteSpecialCommand)

        pasteSpecialCommand = New MyPasteSpecialCommand(iSht.Cells(destRow, destCol), PasteType.AllExceptBorders, PasteOperation.None, False, False)
        CommandManager.Execute(pasteSpecialCommand)
        ' A second values-only paste replaces any formulas brought in by the previous paste with
        ' their results.
        If ReturnNoFormulas Then
            pasteSpecialCommand = New MyPasteSpecialCommand(iSht.Cells(destRow, destCol), PasteType.Values, PasteOperation.None, False, False)
            CommandManager.Execute(pasteSpecialCommand)
        End If

        Dim nbRows As Integer = iSht.UsedRange.RowCount
        Dim nbCols As Integer = iSht.UsedRange.ColumnCount

        Dim vals(nbRows - 1, nbCols - 1) As String
        Dim cmts(nbRows - 1, nbCols - 1) As String

        For row As Integer = 0 To nbRows - 1
            For col As Integer = 0 To nbCols - 1
                If iSht.Cells(row + destRow, col + destCol).Formula IsNot Nothing Then
                    ' A numeric cell whose displayed text parses as a date is returned as that
                    ' text, so a date serial shown as a date doesn't come back as a raw number.
                    If CheckForDates AndAlso iSht.Cells(row + destRow, col + destCol).ValueType = SpreadsheetGear.ValueType.Number AndAlso IsDate(iSht.Cells(row + destRow, col + destCol).Text) Then
                        vals(row, col) = iSht.Cells(row + destRow, col + destCol).Text
                    Else
                        vals(row, col) = iSht.Cells(row + destRow, col + destCol).Formula.ToString
                    End If
                Else
                    vals(row, col) = ""
                End If

                If iSht.Cells(row + destRow, col + destCol).Comment IsNot Nothing Then
                    cmts(row, col) = iSht.Cells(row + destRow, col + destCol).Comment.ToString()
                Else
                    cmts(row, col) = ""
                End If
            Next
        Next


        wbkView.Dispose()
        iWbk.Close()
        Return New ClipBoardData() With {.NbRows = nbRows, .NbCols = nbCols, .Values = vals, .Comments = cmts}
    End Function
    Public Shared Function EvaluateClipBoardText(iData As IDataObject, Optional DestRow As Integer = 0, Optional DestCol As Integer = 0, Optional ReturnNoFormulas As Boolean = False, Optional CheckForDates As Boolean = True) As ClipBoardData

        Dim ClipboardText As String

        ' Without a data object, the grid is built through the workbook paste path instead.
        If iData Is Nothing Then
            Return EvaluateClipBoardText(DestRow, DestCol, ReturnNoFormulas, CheckForDates)
        End If

        ClipboardText = ""
        If iData.GetDataPresent(DataFormats.Text) Then
            ClipboardText = CStr(iData.GetData(DataFormats.Text))
        End If

        Dim chars() As Char = ClipboardText.ToCharArray
        Dim rowEndings() As Integer = New Integer(chars.Length - 1) {}

        For i As Integer = 0 To chars.Length - 1
            rowEndings(i) = AscW(chars(i))
        Next


        Dim CrLf() As Char = {vbCr, vbLf}

        Dim Rows() As String = ClipboardText.Split(vbLf)
        Dim NbRows As Integer = Rows.Length
        ' Example: "a\tb\r\nc\r\n" splits into three pieces, the last one empty, so NbRows drops
        ' to 2.
        If ClipboardText.EndsWith(vbCr) Or ClipboardText.EndsWith(vbLf) Then NbRows = NbRows - 1
        Dim Cols() As String = Rows(0).Split(vbTab)
        ' Columns are counted from the first row only, so shorter later rows are padded with empty
        ' strings and extra fields are ignored. Empty text still gives one row and one column
        ' holding "".
        Dim NbCols As Integer = Cols.Length

        Dim Contents(NbRows - 1, NbCols - 1) As String
        Dim Commments(NbRows - 1, NbCols - 1) As String
        For row As Integer = 0 To NbRows - 1
            Cols = Rows(row).Split(vbTab)
            For col As Integer = 0 To NbCols - 1
                Contents(row, col) = If(col < Cols.Length, Cols(col).Trim(CrLf), "")
            Next
        Next
        ' On this path the Comments entries are left as Nothing.
        Return New ClipBoardData() With {.NbRows = NbRows, .NbCols = NbCols, .Values = Contents, .Comments = Commments}
    End Function

    Public Shared Function TranslateTags(tag As String) As String
        Dim traduced As String
        traduced = My.Resources.Resources.ResourceManager.GetString("Tag_" & tag, My.Resources.Resources.Culture)
        ' The lookup uses the resource named "Tag_" plus the tag, in the resources' culture, and a
        ' missing key gives an empty string.
        If traduced Is Nothing Then
            Return ""
        Else
            Return traduced
        End If

    End Function


End Class
