''' <summary>
''' Reads highlighting rules from a worksheet into a list the caller supplies. It adds one
''' PMHighlighting per row, taking each field from the fixed column that DefCol names.
''' </summary>
Public Class PMHighlightingLoader

#Region "Enumerations"
  Private Enum DefCol As Integer
    Name = 0
    RuleOperator = 1
    Value = 2
    ValueTo = 3
    BackColor = 4
    ForeColor = 5
  End Enum
#End Region
#Region "Methods"
  Public Shared Sub LoadHighlightingRules(ByVal rulesSheet As SpreadsheetGear.IWorksheet, ByVal rules As List(Of PMHighlighting))
    ' Cell indexes are zero-based, so rows 0 and 1 are skipped.
    Dim r As Integer = 2
    ' Reading stops at the first empty name cell, so later rows after a gap are ignored.
    Do While rulesSheet.Cells(r, DefCol.Name).Value IsNot Nothing
      Dim name As String = CStr(rulesSheet.Cells(r, DefCol.Name).Value)
      With rulesSheet
        ' Color names that Color.FromName does not know give a color that is not a known color,
        ' not an error.
        rules.Add(New PMHighlighting(
                  name,
                  CStr(.Cells(r, DefCol.RuleOperator).Value),
                  .Cells(r, DefCol.Value).Value,
                  .Cells(r, DefCol.ValueTo).Value,
                  System.Drawing.Color.FromName(CStr(.Cells(r, DefCol.BackColor).Value)),
                  System.Drawing.Color.FromName(CStr(.Cells(r, DefCol.ForeColor).Value))))
      End With
      r += 1
    Loop
  End Sub
#End Region
End Class
