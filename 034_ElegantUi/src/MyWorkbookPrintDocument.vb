' Prints SpreadsheetGear content, taken either from one worksheet with a PrintWhat choice or from
' a list of printables, and copies the paper size and orientation of the relevant worksheet into
' the .NET page settings. OnBeginPrint resets the shared page counter and fills
' DefaultPageSettings. OnQueryPageSettings refreshes each page's settings when printables are
' used. OnPrintPage advances the counter that picks the next printable. PageSetupToPageSettings
' chooses the worksheet, and GetPaperSize maps its paper kind to a size the current printer
' offers.
Imports System.Drawing.Printing
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Printing
Imports LorsaTro.Common

Public Class MyWorkbookPrintDocument
    Inherits WorkbookPrintDocument

    Private _worksheet As IWorksheet
    Private stopWatch As Stopwatch
    Private Printables As List(Of IPrintable)
    ''' <summary>
    ''' Counts the pages handed to the base class so far, and is also the index of the printable
    ''' whose worksheet supplies the settings for the next page.
    ''' </summary>
    Private CurrentPage% = 0
    Private _printWhat As SpreadsheetGear.Printing.PrintWhat
    Private StoredPaperSize As System.Drawing.Printing.PaperSize

    Public Sub New(ByVal sheet As IWorksheet, ByVal printWhat As SpreadsheetGear.Printing.PrintWhat)
        MyBase.New(CType(sheet, ISheet), printWhat)
        _worksheet = sheet
        _printWhat = printWhat
    End Sub

    ''' <summary>
    ''' With this constructor _worksheet stays unset until PageSetupToPageSettings takes the
    ''' worksheet from a printable.
    ''' </summary>
    Public Sub New(ByVal Printables As List(Of IPrintable))
        MyBase.New(Printables)
        Me.Printables = Printables
    End Sub

    Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
        ' Resets CurrentPage to 0, so the default settings come from the first
        ' printable or the given sheet.
        CurrentPage = 0
        PageSetupToPageSettings(DefaultPageSettings)
        MyBase.OnBeginPrint(e)
    End Sub

    ''' <summary>
    ''' With printables, each page gets its settings from the printable at CurrentPage. With a
    ''' single sheet, only whole-workbook printing defers to the base class. In every other case the
    ''' page keeps the defaults set in OnBeginPrint.
    ''' </summary>
    Protected Overrides Sub OnQueryPageSettings(ByVal e As QueryPageSettingsEventArgs)
        If Printables IsNot Nothing Then
            PageSetupToPageSettings(e.PageSettings)
        ElseIf _printWhat = SpreadsheetGear.Printing.PrintWhat.Workbook Then
            MyBase.OnQueryPageSettings(e)
        End If
    End Sub

    Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
        ' Incremented before the base prints, so the next OnQueryPageSettings reads the following
        ' printable: page 1 uses index 0, and page 2 uses index 1.
        CurrentPage += 1
        MyBase.OnPrintPage(e)
    End Sub

    Private Sub PageSetupToPageSettings(ByVal PageSettings As PageSettings)
        ' Once past the end of the list, _worksheet keeps the last printable's sheet, so any extra
        ' pages reuse its settings.
        If Printables IsNot Nothing AndAlso Printables.Count > CurrentPage Then
            _worksheet = CType(Printables(CurrentPage), IRange).Worksheet
        End If
        If _worksheet IsNot Nothing Then
            StoredPaperSize = GetPaperSize()
            If StoredPaperSize IsNot Nothing Then
                ' The paper size is left untouched when the printer has no matching size, but
                ' orientation is still applied below.
                PageSettings.PaperSize = StoredPaperSize
            End If
            With _worksheet.PageSetup
                PageSettings.Landscape = (.Orientation = PageOrientation.Landscape)
            End With
        End If
    End Sub

    Private Function GetPaperSize() As System.Drawing.Printing.PaperSize
        If _worksheet IsNot Nothing Then
            With _worksheet.PageSetup
                ' Looks up the sheet's paper kind in the printer's sizes, keyed by PaperKind.
                ' Returns Nothing when there is no table for this printer name or the table lacks
                ' that kind.
                Dim paperSizes As Dictionary(Of PaperKind, System.Drawing.Printing.PaperSize) = PrinterCache.GetPaperSizesReduced(Me.PrinterSettings.PrinterName)
                If paperSizes IsNot Nothing AndAlso paperSizes.ContainsKey(.PaperSize) Then
                    Return paperSizes(.PaperSize)
                End If
            End With
        End If
        Return Nothing
    End Function


End Class
