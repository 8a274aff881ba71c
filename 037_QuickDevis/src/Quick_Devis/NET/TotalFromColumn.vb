' Defines the worksheet function TotalFromColumn(column letter), which copies one cell of the
' report's expanded worksheet into the calling cell. The row is the report's total row, chosen by
' report type, and the column is shifted 26 to the right. Evaluation is locked on the report
' object, so concurrent recalculations read it one at a time.
Imports System.Windows.Forms
Imports SpreadsheetGear
Imports LorsaTro.Startup
Imports MelneRia

Namespace Quick_Devis.NET
Public Class TotalFromColumn
    Inherits SpreadsheetGear.CustomFunctions.Function

    Dim clReports As clReports
    Public Overrides Sub Evaluate(ByVal arguments As SpreadsheetGear.CustomFunctions.IArguments, ByVal result As SpreadsheetGear.CustomFunctions.IValue)
        If clReports Is Nothing Then
            result.Error = SpreadsheetGear.ValueError.NA
            Exit Sub
        End If
        SyncLock clReports
            ' StartCol is the number GetColumnAsNumber returns for the letter plus 26.
            Dim StartCol As Integer
            Dim StartRow As Integer

            ' Requirement: 1 argument 
            If arguments.Count <> 1 Then
                ' Any argument count other than one yields #REF!, distinct from the #N/A used for
                ' missing report data.
                result.Error = SpreadsheetGear.ValueError.Ref
                Exit Sub
            End If

            ' Get the column letter and turn into a number
            StartCol = QDAPI.Common.GetColumnAsNumber(arguments.GetText(0)) + 26


            If clReports Is Nothing OrElse clReports.clPageBreak Is Nothing OrElse clReports.clPageBreak.Rows Is Nothing Then
                result.Error = SpreadsheetGear.ValueError.NA
                Exit Sub
            End If

            ' Nomen reports read the row at EndNormalArea and WBS reports the row at
            ' StartTotalHeader; a zero or negative row gives #N/A, and for any other report type
            ' StartRow stays 0.
            If TypeOf clReports Is clReportsNomen Then
                If clReports.clPageBreak.Rows.EndNormalArea > 0 Then
                    StartRow = clReports.clPageBreak.Rows.EndNormalArea
                Else
                    result.Error = SpreadsheetGear.ValueError.NA
                    Exit Sub
                End If
            ElseIf TypeOf clReports Is clReportsWBS Then
                If clReports.clPageBreak.Rows.StartTotalHeader > 0 Then
                    StartRow = clReports.clPageBreak.Rows.StartTotalHeader
                Else
                    result.Error = SpreadsheetGear.ValueError.NA
                    Exit Sub
                End If
            End If

            ' The cell's type passes through unchanged, except that a numeric 0 becomes an empty
            ' result, so a zero total shows as a blank cell.
            Select Case clReports.ExpandedWorksheet.Cells(StartRow, StartCol).ValueType
                Case SpreadsheetGear.ValueType.Number
                    If clReports.ExpandedWorksheet.Cells(StartRow, StartCol).Value = 0 Then
                        result.SetEmpty()
                    Else
                        result.Number = clReports.ExpandedWorksheet.Cells(StartRow, StartCol).Value
                    End If
                Case SpreadsheetGear.ValueType.Text
                    result.Text = clReports.ExpandedWorksheet.Cells(StartRow, StartCol).Value
                Case SpreadsheetGear.ValueType.Logical
                    result.Logical = clReports.ExpandedWorksheet.Cells(StartRow, StartCol).Value
                Case SpreadsheetGear.ValueType.Error
                    result.Error = clReports.ExpandedWorksheet.Cells(StartRow, StartCol).Value
                Case SpreadsheetGear.ValueType.Empty
                    result.SetEmpty()
            End Select
        End SyncLock
    End Sub

    ''' <summary>
    ''' Registers under the name TotalFromColumn with automatic volatility and a variant result; a
    ''' Nothing report makes every call return #N/A.
    ''' </summary>
    Public Sub New(clReports As clReports)

        ' Call the base class constructor.
        MyBase.New("TotalFromColumn", SpreadsheetGear.CustomFunctions.Volatility.Automatic, SpreadsheetGear.CustomFunctions.ValueType.Variant)
        Me.clReports = clReports
    End Sub

End Class
End Namespace
