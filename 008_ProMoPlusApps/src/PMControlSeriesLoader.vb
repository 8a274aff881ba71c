' Fills a dictionary of series, each mapping item keys to their text in the current language, from
' a worksheet read top to bottom from row index 2. A non-empty Name cell starts or re-opens a
' series, and blank Name cells continue it. The three view headings close the current series, so
' rows are skipped until the next name.
Imports ProMoPlus.Common
Imports SpreadsheetGear.Windows.Forms

Public Class SerieItem
	Public Name As String
	Public Item As String
	Public NativeLanguage As String
	Public Sub New(name As String, item As String, natLang As String)
		Me.Name = name
		Me.Item = item
		Me.NativeLanguage = natLang
	End Sub
End Class

Public Class PMControlSeriesLoader

	Private Enum DefCol
		Name = 0
		Item = 1
		NativeLanguage = 2
		English = 3
		Spanish = 4
		Dutch = 5
		Italian = 6
		German = 7
		Chinese = 8
	End Enum

	Public Shared Sub LoadPMControlSeries(PMapp As PMApplication, wsht As SpreadsheetGear.IWorksheet, series As Dictionary(Of String, Dictionary(Of String, String)))
		Dim currName As String = Nothing
		' Offsets from the NativeLanguage column. For example, a language number of 1 reads column
		' 3.
		Dim langCol = CInt(DefCol.NativeLanguage) + PMDesc.GetLanguageNo()
		For i = 2 To wsht.UsedRange.RowCount - 1
			Dim name = CStr(If(wsht.Cells(i, CInt(DefCol.Name)).Value, String.Empty))
			Select Case name
				Case "PROJECTS VIEW", "FILTERS VIEW", "BALANCE VIEW" 'PROD-41 BALANCE Control
					currName = Nothing
				Case Else
					If Not String.IsNullOrEmpty(name) Then
						currName = name

						If Not series.ContainsKey(currName) Then
							series.Add(currName, New Dictionary(Of String, String))
						Else
							' The duplicate is reported, but the following rows still merge into
							' the existing series.
							PMapp.AddNotPassedValidation(New PMSerieAlreadyExistsException(currName, i))
						End If
					End If

					If Not String.IsNullOrEmpty(currName) Then
						Dim key = CStr(If(wsht.Cells(i, CInt(DefCol.Item)).Value, String.Empty))
						' The first value for a key wins. Repeated empty keys are dropped without
						' a report.
						If Not series(currName).ContainsKey(key) Then
							series(currName).Add(key, CStr(If(wsht.Cells(i, langCol).Value, String.Empty)))
						Else
							If Not String.IsNullOrEmpty(key) Then
								PMapp.AddNotPassedValidation(New PMSerieKeyAlreadyExistsException(key, currName, i))
							End If
						End If
					End If
			End Select
		Next

	End Sub
End Class
