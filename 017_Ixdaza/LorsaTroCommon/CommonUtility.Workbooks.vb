Imports SpreadsheetGear

''' <summary>
''' Workbook and range helpers.
''' </summary>
Partial Public NotInheritable Class CommonUtility

    ''' <summary>
    ''' Merges the range. Merged areas overlapping it are unmerged first, so two merges never
    ''' overlap; a single cell is left as it is.
    ''' </summary>
    Public Shared Sub SafeMergeRange(range As IRange)
        If range Is Nothing OrElse range.CellCount < 2 Then Exit Sub
        For row As Integer = range.Row To range.Row + range.RowCount - 1
            For column As Integer = range.Column To range.Column + range.ColumnCount - 1
                Dim cell As IRange = range.Worksheet.Cells(row, column)
                If cell.MergeCells Then cell.MergeArea.UnMerge()
            Next
        Next
        range.Merge()
    End Sub

    ''' <summary>
    ''' Unmerges every merged area that the range touches (whole areas, also their parts outside
    ''' the range). Nothing is done for Nothing or a range without merged cells.
    ''' </summary>
    Public Shared Sub SafeUnMergeRange(range As IRange)
        If range Is Nothing Then Exit Sub
        Dim area As IRange = range.EntireMergeArea
        If area IsNot Nothing Then area.UnMerge()
    End Sub

    ''' <summary>
    ''' Removes the hyperlinks of the range; the cell contents stay.
    ''' </summary>
    Public Shared Sub DeleteHyperlinks(range As IRange)
        If range Is Nothing Then Exit Sub
        Dim links As IHyperlinks = range.Worksheet.Hyperlinks
        For index As Integer = links.Count - 1 To 0 Step -1
            Dim anchor As IRange = links(index).Range
            If anchor.Row <= range.Row + range.RowCount - 1 AndAlso anchor.Row + anchor.RowCount - 1 >= range.Row AndAlso
               anchor.Column <= range.Column + range.ColumnCount - 1 AndAlso anchor.Column + anchor.ColumnCount - 1 >= range.Column Then
                links(index).Delete()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Puts a hyperlink on the range, showing the address itself. E-mail addresses get "mailto:"
    ''' and folder or file paths "file://". Any link already there is replaced.
    ''' </summary>
    Public Shared Sub SetHyperlink(range As IRange, address As String)
        If range Is Nothing OrElse String.IsNullOrEmpty(address) Then Exit Sub
        DeleteHyperlinks(range)
        Dim target As String = address.Trim()
        Dim lower As String = target.ToLowerInvariant()
        If lower.StartsWith("www.") Then
            target = "http://" & target
        ElseIf target.Contains("@") AndAlso Not lower.Contains("://") AndAlso Not lower.StartsWith("mailto:") Then
            target = "mailto:" & target
        ElseIf lower.StartsWith("\\") Then
            target = "file://" & target
        End If
        range.Worksheet.Hyperlinks.Add(range, target, "", address, address)
    End Sub

    ''' <summary>
    ''' Opens the workbook file in a workbook set of its own, with the current culture; an empty name
    ''' gives a new empty workbook.
    ''' </summary>
    Public Shared Function OpenWorkbook(fileName As String) As IWorkbook
        If String.IsNullOrEmpty(fileName) Then Return Factory.GetWorkbook(Globalization.CultureInfo.CurrentCulture)
        Return Factory.GetWorkbook(fileName, Globalization.CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Closes the workbook without saving it; Nothing is ignored.
    ''' </summary>
    Public Shared Sub CloseWorkbook(workbook As IWorkbook)
        If workbook Is Nothing Then Exit Sub
        workbook.Close()
    End Sub

End Class
