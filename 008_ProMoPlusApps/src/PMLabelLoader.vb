''' <summary>
''' Fills a dictionary the caller supplies with labels from a worksheet. Each label is keyed by the
''' name in column 0, with its text read from the current language's column.
''' </summary>
Public Class PMLabelLoader

#Region "Enumerations"
  Public Enum PMLblDefCol As Integer
    Name
    NativeLanguage
  End Enum
#End Region

#Region "Methods"
  Public Shared Sub LoadLabels(ByVal labelsSheet As SpreadsheetGear.IWorksheet,
                               ByVal labels As Dictionary(Of String, PMLabel))
    Dim labelName As String
    ' Language columns follow the name column, so language number 0 reads column 1.
    Dim iCol As Integer = 1 + PMDesc.GetLanguageNo
    For iRow = 2 To labelsSheet.UsedRange.RowCount - 1
      labelName = CStr(labelsSheet.Cells(iRow, 0).Value)
      ' Empty names are skipped, and the first row wins for a repeated name.
      If Not String.IsNullOrEmpty(labelName) AndAlso Not labels.ContainsKey(labelName) Then
        labels.Add(labelName, New PMLabel(labelName, CStr(labelsSheet.Cells(iRow, iCol).Value)))
      End If
    Next iRow
  End Sub
#End Region
End Class
