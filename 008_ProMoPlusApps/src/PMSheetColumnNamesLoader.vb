' Reads header cells of a worksheet and maps each header text to a query column alias, storing the
' alias with the cell's row or column index in the caller's cols dictionary. LoadSheetColumnNames
' handles plain lists laid out across a row or down a column, while LoadBreakdownColumnNames
' handles a header row that may also name the series value, group-by columns and aggregate
' functions. Both look names up in PMcolumns under the key "projects.<name>", store header
' formulas under keys built from the cell address, and keep only the first position of a repeated
' alias.
Imports SpreadsheetGear
Imports Common4Server
Imports LorsaTro.Oidc.Common

Public Class PMSheetColumnNamesLoader
	''' <summary>
	''' This inner function scans a sheet and load the different column names starting from the specified cell.
	''' It will stop when finding an empty cell adjacent to the header
	''' </summary>
	''' <param name="rptSheet">The sheet to scan</param>
	''' <param name="cols">The resulting collection of columns dictionary</param>
	''' <param name="startColIdx">The column number where to search the first column name (-1 if not specified)</param>
	''' <param name="startRowIdx">The row number where to search the columns</param>
	Public Shared Sub LoadSheetColumnNames(PMapp As PMApplication, rptSheet As SpreadsheetGear.IWorksheet, ByVal cols As Dictionary(Of String, Integer), ByRef startColIdx As Integer, ByVal startRowIdx As Integer, PMcolumns As Dictionary(Of String, PMColumn), horizontalTable As Boolean)
		' With no start column given, the first cell whose whole value is "Field names" sets it,
		' and the ByRef parameter hands that column back to the caller.
		If startColIdx < 0 Then
            Dim searchCol As IRange = rptSheet.Range.Find("Field names", Nothing, FindLookIn.Values, LookAt.Whole, SearchOrder.ByColumns, SearchDirection.Next, False)
            If (searchCol IsNot Nothing) Then
                startColIdx = searchCol.Column
            End If

        End If
        Dim r As Integer = startRowIdx
        Dim c As Integer = startColIdx
		' colIdx is the moving index: the column for a horizontal table, the row otherwise, and it
		' is also the value stored for each alias.
		Dim colIdx = If(horizontalTable, c, r)

		Dim formulaCount As Integer = 1
		If c < 0 OrElse r < 0 Then Exit Sub
        ' Empty cells are skipped rather than ending the scan, which runs until the index reaches
        ' the used range's column or row count.
        While c < rptSheet.UsedRange.ColumnCount AndAlso r < rptSheet.UsedRange.RowCount
            If rptSheet.Range(r, c).HasFormula Then
                cols.Add("formula" & formulaCount & "=" & rptSheet.Range(r, c).Address, colIdx)
            Else
                Dim originalColumnName As String = rptSheet.Range(r, c).Value
                If Not String.IsNullOrEmpty(originalColumnName) Then
                    Dim sanitizedColumnName As String = originalColumnName.ToLower
					Dim columnName As String = ""
					' Names are lowercased first; a known project column maps to its series value
					' alias and takes precedence over every rule below, including "number".
					If PMcolumns.ContainsKey("projects." & sanitizedColumnName) Then
						columnName = PMcolumns("projects." & sanitizedColumnName).SerieValueColumnAlias
					ElseIf sanitizedColumnName Like "id_*" Then
						Dim nameWithoutIdPrefix As String = sanitizedColumnName.Substring(3, sanitizedColumnName.Length - 3)
						If PMcolumns.ContainsKey("projects." & nameWithoutIdPrefix) Then
							columnName = PMcolumns("projects." & nameWithoutIdPrefix).ColumnAlias
						Else
							PMapp.AddNotPassedValidation(New PMColumnNotExistsException(rptSheet.Name, sanitizedColumnName))
						End If
                    ElseIf sanitizedColumnName = "number" Then
                        columnName = "Lnumber"
                    Else
                        Select Case sanitizedColumnName
                            Case "whoown", "number", "creationdate", "lastqdvpath", "lastchguser", "lastchgdate", "projectid", "projectver",
                                "projectver_letter", "hasdocument", "numberofdocuments", "ltlabel", "project_creationdate"
                                columnName = sanitizedColumnName
                        End Select
                    End If
                    ' A repeated alias keeps its first position.
                    If Not [String].IsNullOrEmpty(columnName) AndAlso Not cols.ContainsKey(columnName) Then
                        cols.Add(columnName, colIdx)
                    End If
                End If

            End If

			colIdx += 1
			' Only the moving axis advances; the other index stays fixed on the header row or
			' column.
			If horizontalTable Then c = colIdx Else r = colIdx
		End While

	End Sub

	''' <summary>
	''' Scans one header row rightward from startColIdx. Group-by and aggregate headers are encoded
	''' into alias strings carrying an order number shared with formula cells.
	''' </summary>
	Public Shared Sub LoadBreakdownColumnNames(rptSheet As SpreadsheetGear.IWorksheet, ByVal cols As Dictionary(Of String, Integer), ByRef startColIdx As Integer, ByVal startRowIdx As Integer, PMcolumns As Dictionary(Of String, PMColumn), serieColName As String)
		Dim r As Integer = startRowIdx
		Dim c As Integer = startColIdx
		Dim originalColumnName As String
		Dim formulaCount As Integer = 1
		If c < 0 OrElse r < 0 Then Exit Sub
		' Scanning stops at the used range's column count or at a "*" header, whichever comes
		' first.
		While c < rptSheet.UsedRange.ColumnCount
			If rptSheet.Range(r, c).HasFormula Then
                cols.Add("formula" & formulaCount & "=" & rptSheet.Range(r, c).Address, c)
                formulaCount += 1
            Else
                originalColumnName = rptSheet.Range(r, c).Value
                If Not String.IsNullOrEmpty(originalColumnName) Then
                    ' "by(...)" headers skip sanitizing so their inner name reaches the group-by
                    ' rule unchanged.
                    If Not originalColumnName Like "by(*)" Then originalColumnName = PMDescriptor.SanitizeColumnName(originalColumnName)
                    If originalColumnName = "*" Then Exit While
                    Dim columnName = ""
                    Select Case originalColumnName
                        Case "id"
                            ' "id" resolves through the series column given by the caller, not
                            ' through its own name.
                            If PMcolumns.ContainsKey("projects." + serieColName) Then columnName = PMcolumns("projects." + serieColName).ColumnAlias
                        Case "value"
                            columnName = serieColName
                        Case "numberofprojects", "percentofprojects", "whoown", "creationdate", "lastqdvpath", "lastchguser", "lastchgdate",
                            "projectid", "projectver", "projectver_letter", "isactive", "ltlabel", "project_creationdate"
                            columnName = originalColumnName
                        Case Else
                            If PMcolumns.ContainsKey("projects." + originalColumnName) Then
                                columnName = PMcolumns("projects." + originalColumnName).SerieValueColumnAlias
                            ElseIf originalColumnName Like "id_*" Then
                                Dim nameWithoutIdPrefix As String = originalColumnName.Substring(3, originalColumnName.Length - 3)
                                If PMcolumns.ContainsKey("projects." & nameWithoutIdPrefix) Then columnName = PMcolumns("projects." + nameWithoutIdPrefix).ColumnAlias
                            ElseIf originalColumnName Like "by(*)" Then
                                ' For "by(region)", Substring(3, 10 - 4) yields "region", and with
                                ' counter 1 the alias becomes "groupby=1=region".
                                columnName = "groupby=" + formulaCount.ToString + "=" + originalColumnName.Substring(3, originalColumnName.Length - 4)
                                formulaCount += 1
                            ElseIf originalColumnName Like "*(*)" Then
                                Dim openBracketPos = originalColumnName.IndexOf("(")
                                Dim colName = originalColumnName.Substring(openBracketPos + 1, originalColumnName.Length - openBracketPos - 2)
                                Dim funcName = originalColumnName.Substring(0, openBracketPos)
                                If PMcolumns.ContainsKey("projects." + colName) Then columnName = "aggfunction=" + formulaCount.ToString + "=" + funcName + "=" + PMcolumns("projects." + colName).SerieValueColumnAlias
                                formulaCount += 1
                            ElseIf originalColumnName = "number" Then ' limit only to the last part of the number
                                columnName = "Lnumber"
                            End If
                    End Select
                    ' As in LoadSheetColumnNames, duplicate aliases keep their first column, and
                    ' empty results are dropped.
                    If Not [String].IsNullOrEmpty(columnName) AndAlso Not cols.ContainsKey(columnName) Then
                        cols.Add(columnName, c)
                    End If
                End If
            End If
            c += 1
		End While
	End Sub

End Class
