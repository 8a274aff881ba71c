' Reads control definitions row by row from lastRowLoadedIdx and, for each control, finds its
' anchor cell on the controls sheet to build and register a PMControl. Reading stops at the next
' view heading, and that row index is handed back through lastRowLoadedIdx so a later call can
' resume there. Each control is keyed by the lower-cased sheet name plus the address of its merged
' area. A second definition that resolves to an already registered key is kept in
' PMDesc.PMInactiveControls rather than replacing the first.
Imports ProMoPlus.Common
Imports SpreadsheetGear

Public Class PMControlsLoader

	Public Shared Sub LoadPMControls(PMapp As PMApplication, controlDefsSheet As IWorksheet, PMcontrols As Dictionary(Of String, PMControl), controlsSheet As IWorksheet, ByRef lastRowLoadedIdx As Integer)


		Dim loadedControlNames As New List(Of String)

		Dim controlName As String
		Dim currentCol As Integer
		Dim i As Integer
		Dim namesPrefix = controlsSheet.Name.ToLower & "."
		Dim pmVer = CommonUtility.GetPMTemplateVersion(controlDefsSheet.Workbook)
		' The comment column is the language number added to U for version 1 templates, and to BA
		' otherwise.
		Select Case pmVer
			Case 1 : currentCol = controlDefsSheet.Range("U1").Column + PMDesc.GetLanguageNo()
			Case Else
				currentCol = controlDefsSheet.Range("BA1").Column + PMDesc.GetLanguageNo()
		End Select

		With controlDefsSheet

			For i = lastRowLoadedIdx To .UsedRange.RowCount - 1

				controlName = CStr(If(.Cells(i, 0).Value, String.Empty))
				If controlName = "FILTERS VIEW" OrElse controlName = "BALANCE VIEW" Then 'PROD-41 Add "BALANCE"
					Exit For
				End If
				' Empty names and names starting with "#" are skipped without being recorded as
				' loaded.
				If String.IsNullOrEmpty(controlName) OrElse controlName.StartsWith("#") Then
					Continue For
				End If

				' Duplicates are detected only among rows read in this call.
				If Not loadedControlNames.Contains(controlName) Then
					loadedControlNames.Add(controlName)

					' Case-insensitive search by rows for a cell whose value contains the name
					' followed by ";".
					Dim controlCellRng = controlsSheet.Range.Find(controlName & ";", Nothing, FindLookIn.Values, LookAt.Part, SearchOrder.ByRows, SearchDirection.Next, False)
					If controlCellRng IsNot Nothing Then
						Dim controlId = namesPrefix & controlCellRng.EntireMergeArea.Address
						CommonUtility.WriteToLog(controlName & " control found: " & controlId)
						' Row i is zero-based, so the A1-style reference "i+1:i+1" is this same
						' row; for example, i=5 gives "6:6". A missing order value falls back to
						' i-3, and a missing value in column 12 defaults to True.
						Dim control As New PMControl(PMapp, controlsSheet, .Cells(i + 1 & ":" & (i + 1)), controlName,
						If(.Cells(i, 1).Value, i - 3), .Cells(i, 4).Value, .Cells(i, 5).Value, String.Empty, controlCellRng,
						.Cells(i, 8).Value, If(.Cells(i, 12).Value, True))
						control.Mandatory = .Cells(i, 9).Value
						control.LinkedToControl = .Cells(i, 10).Value
						control.FieldsDisplay = CStr(If(.Cells(i, 6).Value, String.Empty))
						control.Size = .Cells(i, 2).Value
						control.Comment = .Cells(i, currentCol).Value
						control.FontStyle = .Cells(i, 17).Value
						control.FilterField = PMDescriptor.SanitizeColumnName(.Cells(i, 23).Value)
						control.IsConfidential = CommonUtility.String2Boolean(.Cells(i, 19).Value, False)
						control.VirtualExpression = .Cells(i, 20).Value

						control.IsEnabledForOldVersions = .Cells(i, 24).Value

						' A key can already exist when another name resolves to the same merged
						' area, or when it was registered by an earlier call.
						If PMcontrols.ContainsKey(controlId) Then
							CommonUtility.WriteToLog("Inactive control")
							If Not PMDesc.PMInactiveControls.ContainsKey(controlId) Then
								PMDesc.PMInactiveControls.Add(controlId, New List(Of PMControl))
							End If
							PMDesc.PMInactiveControls(controlId).Add(control)
							control.IsActive = False
						Else
							PMcontrols.Add(controlId, control)
						End If
					Else
						PMapp.AddNotPassedValidation(New PMControlCellNotFoundException(controlName))
					End If
				Else
					PMapp.AddNotPassedValidation(New PMControlAlreadyExistsException(controlName))
				End If
			Next
		End With
		' After Exit For this is the heading row. If the loop runs out, it is one past the last
		' used row.
		lastRowLoadedIdx = i
	End Sub


End Class
