' Exports estimate figures to the partner application and opens its other features. Export reads
' link identifiers from the estimate's global variables and lets the user pick source columns. It
' then matches each row of an embedded spreadsheet against BOQ and minutes data and builds a
' feedSPIGAOWBS list. That list is serialized to XML and handed to a child application domain. The
' other commands also check InitializeSPIGAO, pass values through childDomain.SetData, run a
' callback there, and read the outcome back through GetData.
Imports System.IO
Imports System.Text
Imports Elegant.Ui
Imports Microsoft.Win32
Imports LorsaTro.WorkbookView.my.resources
Imports SpreadsheetGear
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Runtime.Remoting
Imports System.Security.Policy

Namespace Quick_Devis.NET
Partial Public Class clPartnerApplications

    ''' <summary>
    ''' Rebuilds a returnedSPIGAOWBS object from its XML text with XmlSerializer; it is the
    ''' counterpart of serialize below.
    ''' </summary>
    Private Function deserialize(theData As String) As returnedSPIGAOWBS
        Dim mySer As XmlSerializer = New XmlSerializer(GetType(returnedSPIGAOWBS))
        Dim myReader As System.IO.StringReader = New System.IO.StringReader(theData)
        deserialize = mySer.Deserialize(myReader)
    End Function

    ''' <summary>
    ''' Produces the XML text that ExportToSpigao stores under "DataForExport" for the child-domain
    ''' callback to read.
    ''' </summary>
    Private Function serialize(theObject As feedSPIGAOWBS) As String
        Dim mySer As XmlSerializer = New XmlSerializer(GetType(feedSPIGAOWBS))

        Dim myWriter As New StringWriter
        mySer.Serialize(myWriter, theObject)
        serialize = myWriter.ToString()
    End Function

    ''' <summary>
    ''' The export works in a fixed order: initialize the partner link, require up-to-date selling
    ''' prices, extract the embedded spreadsheet, read the link variables, and ask the user for
    ''' source columns. It then computes one price and quantity per spreadsheet row, serializes them
    ''' and runs the export callback. Every Exit Sub inside the outer Try still runs its Finally, so
    ''' the temporary files are removed on each path.
    ''' </summary>
    Friend Sub ExportToSpigao()
		If InitializeSPIGAO() = False Then
			Exit Sub
		End If

		' Stops here so that stale selling prices are never exported.
		If Myestimate.GetMightNeedRecalcSellingPrices = True Then
            MsgBox(My.Resources.ComputeSellingPricesSPIGAO, MsgBoxStyle.Exclamation, My.Resources.MustComputeSellingPrices)
            Exit Sub
        End If

        Dim specialKey As String = "EFACD235754875EFCA7454AE64CF6093"
        ' GetTempFileName creates an empty file at the base path. The .xlsx name is a second file,
        ' which is why the Finally deletes both paths.
        Dim mypathFileTempBase As String = Path.GetTempFileName
        Dim mypathFileTemp As String = mypathFileTempBase & ".xlsx"
        Try
		Try
			' Writes the spreadsheet stored in the estimate under this key to the temporary .xlsx
			' path. If it is missing, the export ends with a message.
			Myestimate.GetFileAddedFromEstimate("FILES" & specialKey, mypathFileTemp, True)
		Catch ex As Exception
			MsgBox(String.Format(My.Resources.CannotFindFileFromSPIGAO, vbCrLf), MsgBoxStyle.Exclamation)
			Exit Sub
		End Try
		Dim dealGot As Integer = 0
		Dim projectGot As String = ""
		Dim minutesAreSaved As Boolean = False
		' Variable names are compared case-insensitively. A deal ID that does not parse as an
		' integer leaves dealGot at 0, and only the project ID is mandatory.
		Dim listGVs As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = Myestimate.GetGlobalVariables(0)
		For Each gvInfo As QDAPI.Estimate.GlobalVarInfo In listGVs.Values
			If gvInfo.VarName.ToLower = "GLV_SPIGAO_Deal_ID".ToLower Then
				Try
					dealGot = CType(gvInfo.Value.ToString.Trim(), Integer)
                Catch
                End Try
            ElseIf gvInfo.VarName.ToLower = "GLV_SPIGAO_Project_ID".ToLower Then
                projectGot = gvInfo.Value.ToString.Trim
            ElseIf gvInfo.VarName.ToLower = "GLV_SPIGAO_Last_Level_In_Minutes".ToLower Then
                ' Minutes are included only when this variable holds "yes" in any letter case.
                ' This flag hides the minutes panel and skips all minutes lookups below.
                If gvInfo.Value.ToString.ToLower = "YES".ToLower Then minutesAreSaved = True
            End If
        Next

        If projectGot = "" Then
            MsgBox(My.Resources.CannotFindSPIGAOIdentifier, MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Dim wb As IWorkbook = Myestimate.GetWBSWorkbook
		Dim wsWBS As IWorksheet = wb.Sheets("expanded_boq")
		Dim wsMinutes As IWorksheet = wb.Sheets("condensed_boq")

		'first we get the column numbers (zero-based)
		Dim issueToColNumber As New Dictionary(Of Integer, Integer) 'key is issue number, value is column number
		' Row 1 of the expanded sheet holds an issue number for each column from index 26 onward.
		' The first column seen for a given number wins. The dialog's choice is later mapped back
		' to a real column through this dictionary.
		For cCol As Integer = 26 To wsWBS.UsedRange.ColumnCount - 1
			Dim issueNum As Integer = CType(wsWBS.Cells.Item(1, cCol).Value, Integer)
			If issueToColNumber.ContainsKey(issueNum) = False Then issueToColNumber.Add(issueNum, cCol)
		Next
		Dim fSelectSource As New frmSelectSourceForVPandScribe
		'don't show the area that deals with Minutes if they are not saved
        If minutesAreSaved = False Then
            fSelectSource.PanelMinutes.Visible = False
            fSelectSource.Height = fSelectSource.Height - fSelectSource.PanelMinutes.Height
        End If
        GetColsToFeedForms(fSelectSource, wsWBS, minutesAreSaved, False) 'method defined in partial class clPartnerApplication
		Dim colNumWBSQty As Integer = 0
		Dim colNumWBSSellPrice As Integer = 0
		Dim colSellPriceMinutes As String = ""
		Dim colNumQtyMinutes As String = ""
		' Modal, so the selections below are read only after the user closes the dialog.
		fSelectSource.ShowDialog()
		Dim seltdItemQtyWBS As String = ""
		Dim seltdItemSellingPriceWBS As String = ""
		Dim selItemQtyMinutes As String = ""
		Dim selItemSellingPriceMinutes As String = ""
		Dim _validated As String = ""

		If Information.IsNothing(fSelectSource) = False Then
			_validated = fSelectSource._validated
			seltdItemQtyWBS = fSelectSource._selectedItemQtyWBS
			seltdItemSellingPriceWBS = fSelectSource._selectedItemSellingPriceWBS
			selItemQtyMinutes = fSelectSource._selectedItemQtyMinutes
			selItemSellingPriceMinutes = fSelectSource._selectedItemSellingPriceMinutes
			' An empty _validated value means the dialog was cancelled. Nothing is exported and
			' the temporary files are still cleaned up by the outer Finally.
			If _validated = "" Then 'canceled
				If Information.IsNothing(fSelectSource) = False Then
					fSelectSource.Dispose()
					Exit Sub
				End If
			Else
				If Information.IsNothing(fSelectSource) = False Then fSelectSource.Dispose()

				' The column number is carried in the last 10 characters of the selected item
				' text. Those characters are trimmed and converted, so a text ending in "
				' 27" yields 27.
				colNumWBSSellPrice = CType(seltdItemSellingPriceWBS.Substring(seltdItemSellingPriceWBS.Length - 10).Trim(), Integer)
				colNumWBSQty = CType(seltdItemQtyWBS.Substring(seltdItemQtyWBS.Length - 10).Trim(), Integer)
				If minutesAreSaved = True Then
					' For minutes the last 100 characters, trimmed, are a column name rather than
					' a number. It is used as a key for GetRowInfo.
					colSellPriceMinutes = selItemSellingPriceMinutes.Substring(selItemSellingPriceMinutes.Length - 100).Trim()
					colNumQtyMinutes = selItemQtyMinutes.Substring(selItemQtyMinutes.Length - 100).Trim()
				End If

				Dim wbTemp As IWorkbook = Nothing
				Dim wsSPIGAO As IWorksheet = Nothing
				Dim feedSpigaoWBS As New feedSPIGAOWBS
				Dim thefProgress As frmProgress = Nothing
				Dim rowReader As SQLite.SQLiteDataReader = Nothing

				Try
					Try
						wbTemp = Factory.GetWorkbook(mypathFileTemp)
						wsSPIGAO = wbTemp.Worksheets(0)
					Catch ex As Exception
						MessageBox.Show(My.Resources.FileCannotBeRead & _
										vbCrLf & vbCrLf & ex.Message, My.Resources.CannotReadFromFile)
						Exit Sub
					End Try

					thefProgress = New frmProgress
					thefProgress.ProgressBar.Maximum = 100
					thefProgress.LabelMain.Text = My.Resources.Initializing
					thefProgress.LabelSecond.Text = My.Resources.CollectingIdentifiers
					thefProgress.Show()
					thefProgress.Refresh()

					'we need the reference to the article associated with BOQs
					Dim dicoBOQRefArticle As New Dictionary(Of String, String) 'key is BOQ Guid, value is the Ref-Article
					' Collects the BOQ items of the current progress statement. Only hex indices
					' beginning with "001" are kept, and for a repeated GUID the first index read
					' wins.
					rowReader = Myestimate.GetReader("SELECT BOQHexIndex, BOQGuid from Boq WHERE ProgressStatementItBelongs = " & Myestimate.ProgressStatement.ToString)

					If rowReader.HasRows Then
						While rowReader.Read
							Dim boqHexIndex As String = rowReader.GetString((rowReader.GetOrdinal("BOQHexIndex")))
							Dim boqGuid As String = rowReader.GetString((rowReader.GetOrdinal("BOQGuid")))
							If boqHexIndex.StartsWith("001") = True Then
								If dicoBOQRefArticle.ContainsKey(boqGuid) = False Then dicoBOQRefArticle.Add(boqGuid, boqHexIndex)
							End If
						End While
					End If
					rowReader.Close()
					'we need the reference of the minutes
					Dim dicoMinuteRef As New Dictionary(Of String, String) 'key is Minute Guid, value is the actual costing reference for minutes
					If minutesAreSaved = True Then
						rowReader = Myestimate.GetReader("SELECT TaskIndex, LineNumber, Guid from Minutes WHERE ProgressStatementItBelongs = " & Myestimate.ProgressStatement.ToString & " AND LineNumber > 0")
						If rowReader.HasRows Then
							While rowReader.Read()
								Dim taskIndex As String = rowReader.GetString((rowReader.GetOrdinal("TaskIndex")))
								Dim lineNumber As Integer = rowReader.GetInt32((rowReader.GetOrdinal("LineNumber")))
								Dim minuteGuid As String = rowReader.GetString((rowReader.GetOrdinal("Guid")))
								Dim costingRef As String = taskIndex & "-" & Format(lineNumber, "0000")
								If dicoMinuteRef.ContainsKey(minuteGuid) = False Then dicoMinuteRef.Add(minuteGuid, costingRef)
							End While
						End If
						rowReader.Close()
					End If

					thefProgress.LabelMain.Text = My.Resources.Writing
					thefProgress.LabelSecond.Text = My.Resources.WritingDataToCells
					thefProgress.ProgressBar.Value = 20
					thefProgress.Refresh()

					' Converts the issue numbers chosen in the dialog into sheet column indexes.
					' An issue number with no column raises an exception, which the Catch below
					' reports.
					Dim colWBSSellp As Integer = issueToColNumber(colNumWBSSellPrice)
					Dim colWBSQty As Integer = issueToColNumber(colNumWBSQty)
					'and now the real work
					For cRow As Integer = 0 To wsSPIGAO.UsedRange.Row + wsSPIGAO.UsedRange.RowCount - 1
						Dim lineType As String = wsSPIGAO.Cells(cRow, 0).Text.Trim.Replace("'", "")
						' Rows marked "[@]" or "[@][@]" in column 0 produce no item. Rows with an
						' empty identifier in column 4 are skipped as well.
						If lineType = "[@]" Then
							Continue For
						ElseIf lineType = "[@][@]" Then
							Continue For
						End If
						Dim IDSpigaoItem As String = wsSPIGAO.Cells(cRow, 4).Text.Trim.Replace("'", "") 'col 5 for spigao is index 4 here
						If IDSpigaoItem = "" Then
							Continue For
						End If
						' A row counts as a minutes row when column 3 contains "MINUTE". Such rows
						' are never matched against BOQ data, even when their identifier is a BOQ
						' GUID.
						Dim isMinuteItem As Boolean = wsSPIGAO.Cells(cRow, 3).Text.Contains("MINUTE")
						Dim valueToLoadSP As Double = 0
						Dim valueToLoadQty As Double = 0
						If isMinuteItem = False AndAlso dicoBOQRefArticle.ContainsKey(IDSpigaoItem) = True Then
							Dim refToFind As String = dicoBOQRefArticle.Item(IDSpigaoItem)
							'find the row that contains the BOQ item
							Dim foundSP As Boolean = False
							' Searches expanded-sheet rows from index 12 whose column 1 equals 1
							' and whose column 0 text equals the BOQ hex index. The first match
							' supplies the price. The next loop repeats the same search for the
							' quantity column.
							For cRowEE As Integer = 12 To wsWBS.UsedRange.RowCount - 1
								If wsWBS.Cells(cRowEE, 1).Value = 1 Then
									If wsWBS.Cells(cRowEE, 0).Text.Trim = refToFind Then
										valueToLoadSP = wsWBS.Cells(cRowEE, colWBSSellp).Value
										foundSP = True
										Exit For
									End If
								End If
							Next
							Dim foundQTY As Boolean = False
							For cRowEE As Integer = 12 To wsWBS.UsedRange.RowCount - 1
								If wsWBS.Cells(cRowEE, 1).Value = 1 Then
									If wsWBS.Cells(cRowEE, 0).Text.Trim = refToFind Then
										valueToLoadQty = wsWBS.Cells(cRowEE, colWBSQty).Value
										foundQTY = True
										Exit For
									End If
								End If
							Next
							' When no row matches, the price becomes 999999999 and the quantity 1.
							If foundSP = False Then valueToLoadSP = 999999999
							If foundQTY = False Then valueToLoadQty = 1
						ElseIf minutesAreSaved = True AndAlso isMinuteItem = True Then
							If dicoMinuteRef.ContainsKey(IDSpigaoItem) Then
								Dim ref As String = dicoMinuteRef.Item(IDSpigaoItem)
								' Splits the stored reference back apart. This relies on the task
								' index being 24 characters, so the 4-digit line number starts
								' after the hyphen at position 24.
								Dim taskIndex As String = ref.Substring(0, 24)
								Dim lineNumber As Integer = CType(ref.Substring(25, 4), Integer)
								Dim dicoColNameValues As New Dictionary(Of String, Object)
								dicoColNameValues.Add(colSellPriceMinutes, Nothing)
								dicoColNameValues.Add(colNumQtyMinutes, Nothing)
								' GetRowInfo fills the two entries keyed by column name. Their
								' values are then converted to Double for the price and quantity.
								Myestimate.GetRowInfo(taskIndex, lineNumber, QDAPI.Estimate.GetRowInfoMode.Minutes, dicoColNameValues, True, 0, True, True, QDAPI.Estimate.KindAndNames.None, True)
								Dim curSellPrice As Double = CType(dicoColNameValues(colSellPriceMinutes), Double)
								Dim curQty As Double = CType(dicoColNameValues(colNumQtyMinutes), Double)
								valueToLoadSP = curSellPrice
								valueToLoadQty = curQty
							Else
								' A minutes row with no matching minutes line gets 999999999 for
								' both price and quantity.
								valueToLoadSP = 999999999
								valueToLoadQty = 999999999
							End If
						ElseIf wsSPIGAO.Cells(cRow, 0).Text.Trim = "" And wsSPIGAO.Cells(cRow, 1).Text.Trim = "" Then
							valueToLoadSP = 0
						Else
							valueToLoadSP = 999999999
							valueToLoadQty = 999999999
						End If
						Dim toAdd As New feedSPIGAOWBS.itemToFeedSPIGAO
						' The item ID is the column 0 text with quotes removed, not the identifier
						' from column 4.
						toAdd.itemID = lineType
						toAdd.price = valueToLoadSP
						toAdd.quantity = valueToLoadQty
						feedSpigaoWBS.itemList.Add(toAdd)
					Next
					thefProgress.LabelSecond.Text = My.Resources.SavingFile
					thefProgress.ProgressBar.Value = 80
					thefProgress.Refresh()
					thefProgress.Dispose()
				Catch ex As Exception
					MsgBox(My.Resources.CannotBuildToExportToSPIGAO & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
					Exit Sub
				Finally
					' Runs on success and on failure, closing the temporary workbook and the open
					' reader so the temporary file can be deleted later.
					If Information.IsNothing(wbTemp) = False Then wbTemp.Close()
					If rowReader IsNot Nothing Then rowReader.Close()
					If thefProgress IsNot Nothing Then thefProgress.Dispose()
				End Try

				Try

					' The deal ID, project ID and XML payload must be stored in the child domain
					' before the callback runs, because the callback reads them there.
					childDomain.SetData("DealID", dealGot)
					childDomain.SetData("ProjectID", projectGot)
					Dim schema As String = serialize(feedSpigaoWBS)
					childDomain.SetData("DataForExport", schema)
					childDomain.DoCallBack(New CrossAppDomainDelegate(AddressOf clPartnerAppInOtherAppDomain.ExportDataToSPIGAO))
					' A non-empty "Returned" value is an error message to show, except
					' "CANCELLED", which ends the export silently.
					Dim returnedError As String = CStr(childDomain.GetData("Returned"))
					If returnedError <> "" Then
						If returnedError = "CANCELLED" Then
							Exit Sub
						Else
							MsgBox(returnedError, MsgBoxStyle.Critical)
						End If
					End If

				Catch ex As Exception
					MsgBox(My.Resources.CannotExportToSPIGAO & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
				End Try
			End If
		End If
        Finally
            If File.Exists(mypathFileTemp) Then File.Delete(mypathFileTemp)
            If File.Exists(mypathFileTempBase) Then File.Delete(mypathFileTempBase)
        End Try
    End Sub

	''' <summary>
	''' Reports the detected version, or that none is installed, then releases the child domain and
	''' opens the download page in the default browser. When detection fails,
	''' GetSPIGAOFolderAndVersion has already shown its own warning, so two messages appear.
	''' </summary>
	Friend Sub DownloadAndInstallSpigao()
		Dim versionMajor As Integer = 0
		Dim versionMinor As Integer = 0
		Dim versionBuild As Integer = 0
		Dim installPath As String = ""
		Dim GotIt As Boolean = GetSPIGAOFolderAndVersion(installPath, versionMajor, versionMinor, versionBuild)
		If GotIt = True Then
			MsgBox(String.Format(My.Resources.TheVersionOfSPIGAOIs, versionMajor.ToString & "." & versionMinor.ToString & "." & versionBuild.ToString) & vbCrLf & vbCrLf & _
				   My.Resources.DownloadPageWillPopUp, MsgBoxStyle.Information)
		Else
			MsgBox(My.Resources.SPIGAONotInstalled & vbCrLf & vbCrLf & My.Resources.DownloadPageWillPopUp, MsgBoxStyle.Information)
		End If
		ReleaseChildDomain()
		Process.Start("https://support.spigao.com/mon-logiciel/lorsatro-tallelia-ltd/")
	End Sub
    ''' <summary>
    ''' Reads the install folder from the machine registry and the file version of the core library
    ''' found in that folder. Any exception is swallowed and leaves the values empty or zero. The
    ''' outputs are assigned even when the function returns False.
    ''' </summary>
    Private Function GetSPIGAOFolderAndVersion(ByRef installPath As String, ByRef versionMajor As Integer, ByRef versionMinor As Integer, ByRef versionBuild As Integer) As Boolean

		Dim spigaoPath As String = ""
		Dim spigaoVersionMajor As Integer = 0
		Dim spigaoVersionMinor As Integer = 0
		Dim spigaoVersionBuild As Integer = 0
		Dim resultFromReg As Object = Nothing
		Try
			Dim myKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Edisys\IULM", False) 'read only
			If myKey IsNot Nothing Then
				resultFromReg = myKey.GetValue("Path")
				myKey.Close()
			End If

			If (Not Information.IsNothing(resultFromReg)) Then
				spigaoPath = CStr(resultFromReg).Trim
			End If
			If spigaoPath <> "" Then
				If System.IO.Directory.Exists(spigaoPath) = True Then
					If System.IO.File.Exists(spigaoPath & If(spigaoPath.EndsWith("\"), "", "\") & "Edisys.IULM.Core.dll") Then
						Dim myDataInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(spigaoPath & If(spigaoPath.EndsWith("\"), "", "\") & "Edisys.IULM.Core.dll")
						spigaoVersionMajor = myDataInfo.FileMajorPart
						spigaoVersionMinor = myDataInfo.FileMinorPart
						spigaoVersionBuild = myDataInfo.FileBuildPart
					End If

				End If
				' The trailing backslash is removed only after the library path is built, so the
				' returned installPath never ends in "\".
				If spigaoPath.EndsWith("\") Then spigaoPath = spigaoPath.Substring(0, spigaoPath.Length - 1)
			End If
		Catch
		End Try

		versionMajor = spigaoVersionMajor
		versionMinor = spigaoVersionMinor
		versionBuild = spigaoVersionBuild
		installPath = spigaoPath

		'checking version
		If installPath = "" OrElse spigaoVersionMajor * 100000L + spigaoVersionMinor * 1000L + spigaoVersionBuild <> 306003L Then
			MsgBox(My.Resources.WrongSPIGAOInstalled & vbCrLf & vbCrLf & My.Resources.PleaseInstallSPIGAO, MsgBoxStyle.Exclamation)
			Return False
		Else
			Return True
		End If

	End Function

	Friend Sub UserSettingsSpigao()
		If InitializeSPIGAO() = False Then
			Exit Sub
		End If
		Try
			' The settings callback runs in the child domain. A non-empty "Returned" value is
			' treated as an error message.
			childDomain.DoCallBack(New CrossAppDomainDelegate(AddressOf clPartnerAppInOtherAppDomain.EditUserSettings))
			Dim returnedError As String = CStr(childDomain.GetData("Returned"))
			If returnedError <> "" Then
				MsgBox(returnedError, MsgBoxStyle.Critical)
			End If
		Catch ex As Exception
			MsgBox(My.Resources.CannotAcessSPIGAOSettings & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
		End Try
	End Sub
	Friend Sub ImportLocalSpigaoProject()
		If InitializeSPIGAO() = False Then
			Exit Sub
		End If
		Try
			' Unlike the export, this callback reports errors under "ReturnedError" and puts the
			' project ID, or "CANCELLED", under "Returned".
			childDomain.DoCallBack(New CrossAppDomainDelegate(AddressOf clPartnerAppInOtherAppDomain.ImportLocalProjectSPIGAO))
			'Returned is ID of project in projects table of SPIGAO
			Dim returnedError As String = CStr(childDomain.GetData("ReturnedError"))
			If returnedError = "" Then 'no error happened
				Dim projID As String = CStr(childDomain.GetData("Returned"))
				If projID = "CANCELLED" Then Exit Sub
				' A locally imported project has no deal, so the deal is reset to 0 before the
				' project's data is loaded.
				_dealGot = 0
				_projectGot = projID
				GetDataForProject(CType(_dealGot, Integer), _projectGot)
			Else
				MsgBox(My.Resources.CannotReadFromSPIGAOLocal & vbCrLf & vbCrLf & returnedError, MsgBoxStyle.Critical)
			End If


		Catch ex As Exception
			MsgBox(My.Resources.CannotAccessSPIGAO & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
		End Try

	End Sub

	Friend Sub ViewSelectionInSPIGAO()
		DisplayContextualDocument()
	End Sub

	Friend Sub AboutSPIGAO()
		If InitializeSPIGAO() = False Then
			Exit Sub
		End If
		Try
			' Errors from the About callback come back under "ReturnedError".
			childDomain.DoCallBack(New CrossAppDomainDelegate(AddressOf clPartnerAppInOtherAppDomain.AboutSPIGAOinCD))
			Dim returnedError As String = CStr(childDomain.GetData("ReturnedError"))
			If returnedError <> "" Then
				MsgBox(returnedError, MsgBoxStyle.Critical)
			End If
		Catch ex As Exception
			MsgBox(My.Resources.CannotAccessSPIGAO & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
		End Try

	End Sub

	''' <summary>
	''' Needs both the project ID and a nonzero deal ID from the global variables. A deal value that
	''' does not parse leaves 0, which shows the not-available message before InitializeSPIGAO is
	''' called.
	''' </summary>
	Friend Sub View360SPIGAO()
		Dim dealGot As Integer = 0
		Dim projectGot As String = ""
		Dim listGVs As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = Myestimate.GetGlobalVariables(0)
		For Each gvInfo As QDAPI.Estimate.GlobalVarInfo In listGVs.Values
			If gvInfo.VarName.ToLower = "GLV_SPIGAO_Deal_ID".ToLower Then
				Try
					dealGot = CType(gvInfo.Value.ToString.Trim(), Integer)
				Catch
				End Try
			ElseIf gvInfo.VarName.ToLower = "GLV_SPIGAO_Project_ID".ToLower Then
				projectGot = gvInfo.Value.ToString.Trim
			End If
		Next
		If projectGot = "" Then
			MsgBox(My.Resources.CannotFindSPIGAOIdentifier, MsgBoxStyle.Exclamation)
			Exit Sub
		Else
			If dealGot = 0 Then
				MsgBox(My.Resources.View360NotAvailable, MsgBoxStyle.Exclamation)
				Exit Sub
			Else
				If InitializeSPIGAO() = False Then
					Exit Sub
				End If
				Try
					' The keys "ProjectGot" and "DealGot" must be set before the callback, which
					' reads them inside the child domain.
					childDomain.SetData("ProjectGot", projectGot)
					childDomain.SetData("DealGot", dealGot)
					childDomain.DoCallBack(New CrossAppDomainDelegate(AddressOf clPartnerAppInOtherAppDomain.View360SPIGAOinCD))
					Dim returnedError As String = CStr(childDomain.GetData("ReturnedError"))
					If returnedError <> "" Then
						MsgBox(returnedError, MsgBoxStyle.Critical)
					End If
				Catch ex As Exception
					MsgBox(My.Resources.CannotAccessSPIGAO & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
				End Try

			End If
		End If

	End Sub

    ''' <summary>
    ''' Treats the stored project ID as a file path and opens the folder containing it in Explorer.
    ''' For "C:\Jobs\A\x.prj" that folder is "C:\Jobs\A".
    ''' </summary>
    Friend Sub OpenFolderSPIGAO()
        Dim projectGot As String = ""
        Dim listGVs As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = Myestimate.GetGlobalVariables(0)
        For Each gvInfo As QDAPI.Estimate.GlobalVarInfo In listGVs.Values
            If gvInfo.VarName.ToLower = "GLV_SPIGAO_Project_ID".ToLower Then
                projectGot = gvInfo.Value.ToString.Trim
            End If
        Next
        If projectGot = "" Then
            MsgBox(My.Resources.CannotFindSPIGAOIdentifier, MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Dim directPathOpen As String = Path.GetDirectoryName(projectGot)
        Try
            If System.IO.Directory.Exists(directPathOpen) = True Then
                Process.Start("explorer.exe", directPathOpen)
            Else
                MsgBox(String.Format(My.Resources.PathNotFoundOnComputer, directPathOpen), MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            MsgBox(String.Format(My.Resources.CannotAccessFolder, directPathOpen), MsgBoxStyle.Exclamation)
        End Try
    End Sub

End Class
End Namespace
