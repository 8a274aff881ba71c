' Check-box events in the WBS minutes view turn full view on or off for the minutes sheet at the
' clicked cell's address, then resize the view.
Imports SpreadsheetGear
Imports System.Drawing.Printing

Imports LorsaTroAPI

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider


    Private Sub wbViewWBSMinutes_MyCheckBoxChecked(workbookView As Windows.Forms.WorkbookView, ws As IWorksheet, e As IRange)
        ' Checking the box turns full view off.
        MinuteFullView(WSMinutes, e.GetAddress(), fullview:=False)
        ResizeView()
    End Sub
    Private Sub wbViewWBSMinutes_MyCheckBoxUnChecked(workbookView As Windows.Forms.WorkbookView, ws As IWorksheet, e As IRange)
        ' Unchecking the box turns full view back on.
        MinuteFullView(WSMinutes, e.GetAddress(), fullview:=True)
        ResizeView()
    End Sub

End Class

End Namespace
