' Reads table and column definitions from a worksheet into caller-supplied PMTable and PMColumn
' dictionaries, and records each validation failure on PMApplication instead of stopping. Rows are
' scanned top-down: a row with a table name opens a table, and the rows after it without a table
' name define that table's columns until the next table row. Each accepted table first gets its
' built-in columns from AddPMInternalColumns, with labels taken from the internal_fields sheet.
' Sheet rows naming a built-in column then update that existing entry rather than entering the
' columns dictionary.
Imports ProMoPlus.Common
Imports ProMoPlus.Server
Imports ProMoPlus.Common.Server

Public Class PMColumnsLoader

  ''' <summary>
  ''' The member order fixes which sheet column each field is read from, because each value is
  ''' passed straight as the column index to Cells.
  ''' </summary>
  Private Enum DefCol
    TableName
    ColumnName
		KindOfField
		Size
		DefaultValue
		DisplayOrder
		Index
    RelatedTable
    FieldsDisplayed
    Image
    FieldFormat
    FieldWidth
    IsConfidential
    QDVPermission
    SerieName
    ComputedExpression
    VirtualExpression
    IsQuickSearchEnabled
	End Enum

	Public Shared Sub LoadTables(PMapp As PMApplication, tablesSheet As SpreadsheetGear.IWorksheet, columns As Dictionary(Of String, PMColumn), tables As Dictionary(Of String, PMTable), internalTables As Boolean, internalColumns As Dictionary(Of String, PMColumn))
    Dim addCol As Boolean
    Dim lastTable As String = String.Empty
    Dim tName As String
    Dim cName As String, fullName As String
		Dim maxColumnNo As Integer
    Dim version As Double = CommonUtility.GetPMTemplateVersion(tablesSheet.Workbook)

    ' The label column sits after the fixed columns, at column N for version 1 templates and at BA
    ' otherwise, shifted by PMDesc.GetLanguageNo. It supplies both table and column labels.
    If version = 1 Then
      maxColumnNo = tablesSheet.Range("N1").Column + PMDesc.GetLanguageNo
    Else
      maxColumnNo = tablesSheet.Range("BA1").Column + PMDesc.GetLanguageNo
    End If

    For i As Integer = 2 To tablesSheet.UsedRange.RowCount - 1
			tName = CStr(tablesSheet.Cells(i, DefCol.TableName).Value)
			If Not String.IsNullOrEmpty(tName) Then
        ' Names are lower-cased, so keys and later comparisons ignore the case typed in the sheet.
        lastTable = tName.ToLower
        If PMapp.IsReservedWord(lastTable) Then
          PMapp.AddNotPassedValidation(New DatabaseReservedWordException(lastTable))
        End If
				' A built-in table is accepted only when loading internal tables or when it is the
				' main table. A rejected table is reported, and addCol stays False so its column
				' rows are skipped.
				If (internalTables OrElse lastTable = PMDesc.MainTableName) OrElse Not PMApplication.IsBuiltInTable(lastTable) Then
					tables.Add(lastTable, New PMTable(lastTable, tablesSheet.Cells(i, maxColumnNo).Value, tablesSheet.Cells(i, DefCol.Image).Value, internalTables))
          AddPMInternalColumns(internalColumns, tables(lastTable), PMapp)
          addCol = True
          ' For ntaccount, the column-name cell holds semicolon-separated group names, and an
          ' empty cell is reported with its row. For other tables, "autonumber" in any case sets
          ' UseAutoNumbering on the PMDesc.PMtables entry rather than on the tables argument.
          If lastTable = "ntaccount" Then
            If String.IsNullOrEmpty(tablesSheet.Cells(i, DefCol.ColumnName).Value) Then
              PMapp.AddNotPassedValidation(New PMMissingNTGroupException(i))
            Else
              tables(lastTable).NTGroupNames = tablesSheet.Cells(i, DefCol.ColumnName).Value.ToString.Split(";"c)
            End If
          Else
            PMDesc.PMtables(lastTable).UseAutoNumbering = If(tablesSheet.Cells(i, DefCol.ColumnName).Value, "").ToString.ToLower = "autonumber"
          End If
        Else
          PMapp.AddNotPassedValidation(New PMTableNameReservedWordException(lastTable))
          addCol = False
        End If
      Else
        If addCol Then
          cName = PMDescriptor.SanitizeColumnName(tablesSheet.Cells(i, DefCol.ColumnName).Value)
          ' Blank names and names starting with "#" are skipped. A reserved name is reported but
          ' still loaded.
          If Not String.IsNullOrEmpty(cName) AndAlso Not cName.StartsWith("#") Then
						If PMapp.IsReservedWord(cName) Then PMapp.AddNotPassedValidation(New DatabaseReservedWordException(cName))
            fullName = lastTable & "." & cName
						If fullName = "projects.projectid" Then Continue For
						' A built-in column must already exist in internalColumns from
						' AddPMInternalColumns. Any other name builds a new PMColumn from the
						' label, kind, size and default cells.
						Dim col As PMColumn = If(PMApplication.IsBuiltInColumn(cName, lastTable), internalColumns(fullName), New PMColumn(PMapp, lastTable, cName, fullName, tablesSheet.Cells(i, maxColumnNo).Value, tablesSheet.Cells(i, DefCol.KindOfField).Value, CInt(tablesSheet.Cells(i, DefCol.Size).Value), tablesSheet.Cells(i, DefCol.DefaultValue).Value))
            col.Index = CStr(tablesSheet.Cells(i, DefCol.Index).Value)
            ' FieldsDisplayed is read only for the main table; other tables display the column
            ' itself.
            col.FieldsDisplay = If(lastTable = PMDesc.MainTableName, tablesSheet.Cells(i, DefCol.FieldsDisplayed).Value, cName)
						col.RelatedTable = CStr(If(tablesSheet.Cells(i, DefCol.RelatedTable).Value, "")).ToLower
            ' A link column without a related table points at a table named after the column. A
            ' related table on a non-link column is reported but kept.
            If col.RelatedTable = "" AndAlso (col.ColumnType = PMColumnType.type_tablelink OrElse col.ColumnType = PMColumnType.type_multipletablelink) Then col.RelatedTable = col.ColumnName
            If col.RelatedTable <> "" AndAlso col.ColumnType <> PMColumnType.type_tablelink AndAlso col.ColumnType <> PMColumnType.type_multipletablelink Then PMapp.AddNotPassedValidation(New PMColumnInvalidTypeException(cName, lastTable, col.RelatedTable, col.ColumnType))
            col.DisplayOrder = CInt(If(tablesSheet.Cells(i, DefCol.DisplayOrder).Value, 0))
            If PMApplication.IsBuiltInColumn(cName, lastTable) Then
							' Built-in columns keep their name as alias, except "number", which
							' becomes "Lnumber". Others use their ID, e.g. ID 12 gives
							' "fieldid12".
							If cName = "number" Then col.ColumnAlias = "Lnumber" Else col.ColumnAlias = cName
            Else
              col.ColumnAlias = "fieldid" & CStr(col.ID)
            End If
            ' The width is clamped to 50–600, and a blank cell gives 50: for example 30 becomes 50
            ' and 800 becomes 600.
            col.ColumnWidth = Math.Min(Math.Max(CInt(If(tablesSheet.Cells(i, DefCol.FieldWidth).Value, 50)), 50), 600)
            col.IsConfidential = CommonUtility.String2Boolean(tablesSheet.Cells(i, DefCol.IsConfidential).Value, False)
            col.ComputedExpression = tablesSheet.Cells(i, DefCol.ComputedExpression).Value
            col.VirtualExpression = tablesSheet.Cells(i, DefCol.VirtualExpression).Value
            ' Version 1 templates and multiple-link columns get no QDV permission. Otherwise the
            ' sheet letters are matched case-insensitively.
            If version = 1 OrElse col.ColumnType = PMColumnType.type_multipletablelink Then
              col.QDVPermission = PMColumn.AllowEntryE.None
            Else
              Select Case CStr(If(tablesSheet.Cells(i, DefCol.QDVPermission).Value, "")).ToUpper
                Case "R"
                  col.QDVPermission = PMColumn.AllowEntryE.Read_Only
                Case "W"
                  col.QDVPermission = PMColumn.AllowEntryE.Write_Only
                Case "RW"
                  col.QDVPermission = PMColumn.AllowEntryE.Read_Write
                Case Else
                  col.QDVPermission = PMColumn.AllowEntryE.None
              End Select
              ' For a column outside the main table, a table link, a computed column or an
              ' estimate-workflow column with a permission above 0: Read_Write becomes None, and
              ' Read_Only or Write_Only becomes Write_Only.
              If (lastTable <> PMDesc.MainTableName OrElse col.ColumnType = PMColumnType.type_tablelink OrElse col.IsComputed OrElse col.IsEstimateWorkflow) AndAlso col.QDVPermission > 0 Then
                col.QDVPermission = If(col.QDVPermission = PMColumn.AllowEntryE.Read_Write, PMColumn.AllowEntryE.None, PMColumn.AllowEntryE.Write_Only)
              End If
            End If

            col.SerieName = CStr(tablesSheet.Cells(i, DefCol.SerieName).Value)
            col.IsQuickSearchEnabled = CommonUtility.String2Boolean(tablesSheet.Cells(i, DefCol.IsQuickSearchEnabled).Value, False)

            Try
              ' The formula text is used. "longdate" and "shortdate" on date columns become the
              ' current culture's patterns, "@" is dropped for integer and float columns, and an
              ' empty format leaves Format untouched.
              Dim format As String = tablesSheet.Cells(i, DefCol.FieldFormat).Formula
              If Not String.IsNullOrEmpty(format) Then
                If col.ColumnType = PMColumnType.type_date Then
                  Select Case format.ToLower
                    Case "longdate"
                      format = Globalization.DateTimeFormatInfo.CurrentInfo.LongDatePattern
                    Case "shortdate"
                      format = Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                  End Select
                ElseIf format = "@" AndAlso (col.ColumnType = PMColumnType.type_integer OrElse col.ColumnType = PMColumnType.type_float) Then
                  format = ""
                End If
                col.Format = format
              End If
              col.HAlign = tablesSheet.Cells(i, DefCol.FieldFormat).HorizontalAlignment
            Catch ex As Exception
              ' A failure here is passed to HandleGeneralError and loading continues with the next
              ' row, so HAlign may stay unset.
              CommonUtility.HandleGeneralError(ex, False, "")
            End Try

            If Not PMApplication.IsBuiltInColumn(cName, lastTable) Then
              columns.Add(fullName, col)
            Else
              ' ShownFieldName is kept only when CStr yields Nothing; an empty-string label still
              ' replaces it.
              col.ShownFieldName = If(CStr(tablesSheet.Cells(i, maxColumnNo).Value), col.ShownFieldName)
              internalColumns(fullName) = col
            End If
          End If
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Méthode temporaire pour structurer la liste de types de champ format CCell
  ''' </summary>
  Private Shared Function CCellDateFormatToDateFormat(numFormat As String) As String
    Dim deb As Integer = numFormat.IndexOf("]")

    If deb < 0 Then deb = 0
    Dim fin As Integer = numFormat.IndexOf(";")

    If fin < 0 Then fin = numFormat.Length - 1
    Return numFormat.Substring(deb + 1, fin - deb - 1).Replace("m", "M")
  End Function

  ''' <summary>
  ''' Each built-in column is created only when PMDesc.PMInternalColumns lacks its key, yet new
  ''' columns go into the internalColumns argument. Labels come from internal_fields cells, which
  ''' differ between the main table and the others, and fall back to resource strings when the sheet
  ''' or cell is Nothing.
  ''' </summary>
  Private Shared Sub AddPMInternalColumns(internalColumns As Dictionary(Of String, PMColumn), tbl As PMTable, PMapp As PMApplication)
    Dim PMcol As PMColumn
    Dim sheet As SpreadsheetGear.IWorksheet = PMDesc.Workbook.Worksheets("internal_fields")
    Dim tblName As String = tbl.TableName

    If Not PMDesc.PMInternalColumns.ContainsKey(tblName & ".number") Then
      'Le libellé de la colonne number est indiqué dans la feuille descriptif
      PMcol = New PMColumn(PMapp, tblName, "number", tblName & ".number", If(sheet?.Range(If(tblName <> PMDesc.MainTableName, "B6", "B1")).Value, My.Resources.Numero), "varchar", 25, "")
      AddPMInternalColumn(internalColumns, PMcol, 1)
    Else
      'Si le champ number a déjà été créé dans le code, modifier sa taille
      PMcol = PMDesc.PMInternalColumns(tblName & ".number")
      ' An already existing number column is only resized to 25; it is not added again.
      PMcol.FieldSize = 25
      PMDesc.PMInternalColumns.Item(tblName & ".number") = PMcol
    End If
    ' Virtual tables receive only the number column.
    If tbl.IsVirtualTable Then Exit Sub
    If Not PMDesc.PMInternalColumns.ContainsKey(tblName & ".creationdate") Then
      'Le libellé de la colonne creationdate est indiqué dans la feuille descriptif
      PMcol = New PMColumn(PMapp, tblName, ProjectCols.creationdate, tblName & ".creationdate", If(sheet?.Range("B7").Value, My.Resources.DateDeCreation), "date", 0, Nothing)
      AddPMInternalColumn(internalColumns, PMcol, 2)
    End If
    If Not PMDesc.PMInternalColumns.ContainsKey(tblName & ".lastchgdate") Then
      'Le libellé de la colonne lastchgdate est indiqué dans la feuille descriptif
      PMcol = New PMColumn(PMapp, tblName, ProjectCols.lastchgdate, tblName & ".lastchgdate", If(sheet?.Range(If(tblName <> PMDesc.MainTableName, "B9", "B4")).Value, My.Resources.LastChangeDate), "date", 0, Nothing)
      AddPMInternalColumn(internalColumns, PMcol, 3)
      End If
    If Not PMDesc.PMInternalColumns.ContainsKey(tblName & ".lastchguser") Then
      'Le libellé de la colonne lastchguser est indiqué dans la feuille descriptif
      PMcol = New PMColumn(PMapp, tblName, ProjectCols.lastchguser, tblName & ".lastchguser", If(sheet?.Range(If(tblName <> PMDesc.MainTableName, "B8", "B3")).Value, My.Resources.Utilisateur), "varchar", 50, "")
      AddPMInternalColumn(internalColumns, PMcol, 4)
    End If

    ' DisplayOrder positions for the main table: number 1, creation date 2, last change 3, user 4,
    ' version 5, QDV path 6, project creation 7, ltlabel 8 and whoown 0.
    If tblName = PMDesc.MainTableName Then
      If Not PMDesc.PMInternalColumns.ContainsKey("projects.projectver_letter") Then
        PMcol = New PMColumn(PMapp, tblName, "projectver_letter", "projects.projectver_letter", If(sheet?.Range("B5").Value, My.Resources.ColumnVersion), "varchar", 3, "")
        AddPMInternalColumn(internalColumns, PMcol, 5)
      End If
      If Not PMDesc.PMInternalColumns.ContainsKey("projects.lastqdvpath") Then
        PMcol = New PMColumn(PMapp, tblName, "lastqdvpath", "projects.lastqdvpath", If(sheet?.Range("B2").Value, My.Resources.LastQdvPath), "varchar", 250, "")
        AddPMInternalColumn(internalColumns, PMcol, 6)
      End If
      If Not PMDesc.PMInternalColumns.ContainsKey("projects.project_creationdate") Then
        PMcol = New PMColumn(PMapp, tblName, "project_creationdate", "projects.project_creationdate", My.Resources.ProjectCreationDate, "date", 0, Nothing)
        AddPMInternalColumn(internalColumns, PMcol, 7)
      End If
      If Not PMDesc.PMInternalColumns.ContainsKey(tblName & ".ltlabel") Then
        'Le libellé de la colonne  ltlabel est indiqué dans la feuille descriptif
        PMcol = New PMColumn(PMapp, tblName, "ltlabel", tblName & ".ltlabel", If(sheet?.Range("B11").Value, My.Resources.Categorie), "varchar", 50, "")
        AddPMInternalColumn(internalColumns, PMcol, 8)
      End If
      If Not PMDesc.PMInternalColumns.ContainsKey(tblName & ".whoown") Then
        'Le libellé de la colonne  category est indiqué dans la feuille descriptif
        PMcol = New PMColumn(PMapp, tblName, "whoown", tblName & ".whoown", If(sheet?.Range("B10").Value, My.Resources.CategorieIndex), "varchar", 50, "")
        AddPMInternalColumn(internalColumns, PMcol, 0)
      End If
     Else
      ' DisplayOrder positions for other tables: number 1 through user 4, then ltlabel 5 and
      ' whoown 0.
      If Not PMDesc.PMInternalColumns.ContainsKey(tblName & ".ltlabel") Then
        'Le libellé de la colonne  ltlabel est indiqué dans la feuille descriptif
        PMcol = New PMColumn(PMapp, tblName, "ltlabel", tblName & ".ltlabel", If(sheet?.Range("B11").Value, My.Resources.Categorie), "varchar", 50, "")
        AddPMInternalColumn(internalColumns, PMcol, 5)
      End If
      If Not PMDesc.PMInternalColumns.ContainsKey(tblName & ".whoown") Then
        'Le libellé de la colonne  category est indiqué dans la feuille descriptif
        PMcol = New PMColumn(PMapp, tblName, "whoown", tblName & ".whoown", If(sheet?.Range("B10").Value, My.Resources.CategorieIndex), "varchar", 50, "")
        AddPMInternalColumn(internalColumns, PMcol, 0)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Gives every built-in column the same alias rule, width 150, HAlign 2 and its position, then
  ''' adds it under ColumnId. Add throws if the key already exists in internalColumns.
  ''' </summary>
  Private Shared Sub AddPMInternalColumn(internalColumns As Dictionary(Of String, PMColumn), ByRef PMcol As PMColumn, pos As Integer)
    PMcol.ColumnAlias = If(PMcol.ColumnName = "number", "Lnumber", PMcol.ColumnName)
    PMcol.ColumnWidth = 150
    PMcol.HAlign = 2
    PMcol.DisplayOrder = pos
    internalColumns.Add(PMcol.ColumnId, PMcol)
  End Sub

End Class
