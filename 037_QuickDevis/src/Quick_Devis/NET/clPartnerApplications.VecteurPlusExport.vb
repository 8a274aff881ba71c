' Exports an estimate's selling prices to a partner quoting service. It extracts a spreadsheet
' attached to the estimate to a temporary file, fills it with prices and quantities taken from the
' estimate's breakdown, saves it and uploads it through the bridge library. ExportToVecteurPlus
' runs the whole path in a fixed order: it checks that selling prices are computed, extracts the
' attachment, reads the request identifier, gets a login token, asks the user which breakdown
' columns hold quantity and price, then rewrites each data row. DeleteExportFiles removes both
' temporary paths on each early return and in the Finally block of the writing and upload phase.
Imports System.Data.OleDb
Imports Elegant.Ui
Imports KS
Imports Quick_Devis.NET.Structures
Imports SpreadsheetGear
Imports System.IO
Imports LorsaTro.Api
Imports BridgeVecteurPlus
Imports System.Security
Imports System.Security.Permissions
Imports LorsaTro.Api.SystemManagement
Imports LorsaTro.WorkbookView
Imports Ixdaza.EditorConnector


Namespace Quick_Devis.NET
Partial Public Class clPartnerApplications

#Region "Communication needed for Quick Devis Process : mainly with Winsdow inputs for Starting up and closing process"

#Region "Quote Easy Partner"

    ''' <summary>
    ''' Opens the partner service's site through the shell, so it appears in the user's default
    ''' browser.
    ''' </summary>
    Friend Sub VecteurPlusWebSite()

        System.Diagnostics.Process.Start("https://quoteasy.vecteurplus.com")

    End Sub

    ''' <summary>
    ''' Exports in stages, and each stage must succeed before the next starts. Validation,
    ''' extraction, identifier lookup and login can return early after cleaning up. Writing and
    ''' upload run inside one Try whose Finally disposes the progress dialog and deletes the
    ''' temporary files.
    ''' </summary>
    Friend Sub ExportToVecteurPlus()

        'Get selling price computed flag 
        If Myestimate.GetMightNeedRecalcSellingPrices() Then
            ' Stops before any temporary file exists, so nothing needs deleting on this return.
            MsgBox(My.Resources.ComputeSellingPrices, MsgBoxStyle.Exclamation, My.Resources.MustComputeSellingPrices, CType(0, MsgBoxResult))
            Exit Sub
        End If

        ' This fixed key, prefixed with "FILES", names the attachment that holds the spreadsheet
        ' to be filled.
        Dim linkId As String = "ABCDEF0123456789ABCDEF0123456789"

        'Naming of the file to open and save in Excel
        Dim tempFile As String = System.IO.Path.GetTempFileName()
        ' GetTempFileName has already created an empty file at tempFile, so both that path and
        ' this .xlsx path must be deleted later.
        Dim excelFile As String = tempFile & ".xlsx"
        Dim VPlusIdentifier As String = ""
        Dim spreadGearModified As Boolean = False

        Try
            ' Writes the attached spreadsheet to excelFile; any exception is treated as the
            ' attachment not being present in the estimate.
            Myestimate.GetFileAddedFromEstimate("FILES" & linkId, excelFile, True)
        Catch ex As Exception
            MsgBox( _
                String.Format(My.Resources.CannotFindFileFromVPlus, vbNewLine), _
                MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            DeleteExportFiles(tempFile, excelFile)
            Exit Sub
        End Try

        Dim _globVars = Myestimate.GetGlobalVariables(0)
        ' The variable name is matched without regard to case, and the first match wins.
        For Each gv As QDAPI.Estimate.GlobalVarInfo In _globVars.Values
            If gv.VarName.ToLower = "GLV_VPLUS_ID_demande_Quote_Easy".ToLower Then
                VPlusIdentifier = gv.Value.ToString
                Exit For
            End If
        Next


        ' An identifier that is empty or contains a space is rejected, because it is later sent as
        ' the project reference in the upload.
        If VPlusIdentifier = "" Or VPlusIdentifier.Contains(" ") Then
            MsgBox(My.Resources.CannotFindVecteurPlusIdentifier, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            DeleteExportFiles(tempFile, excelFile)
            Exit Sub
        End If

        'Connecting to Vecteur Plus services
        Dim settingsFolder As String = theAPI.GetUserProfilePath
        Dim usertoken As String = ""
        Dim VecteurPlusLogin As String = ""
        Dim VecteurPlusPassword As String = ""

        ' The settings file holds the login on its first line and the password on its second; a
        ' read error leaves both empty, which forces the interactive path below.
        If System.IO.File.Exists(settingsFolder & "VecteurPlusSettings.dat") Then
            Dim objFile As StreamReader = Nothing
            Try
                objFile = New StreamReader(settingsFolder & "VecteurPlusSettings.dat")
                VecteurPlusLogin = objFile.ReadLine
                VecteurPlusPassword = objFile.ReadLine
            Catch
                'do nothing
            Finally
                If Not IsNothing(objFile) Then objFile.Close()
            End Try
        End If

        Dim successLogin As Boolean = False
        If VecteurPlusLogin <> "" And VecteurPlusPassword <> "" Then
            Try
                ' The login is sent in lower case.
                Dim token As String = BridgeVecteurPlus.Functions.Login("api/login", VecteurPlusLogin.ToLower, VecteurPlusPassword) 'login lowercase
                ' A token is accepted only if it has no space and at least 100 characters; a
                ' 99-character reply, for example, is treated as a failed login.
                If Not (token.Contains(" ") Or token.Length < 100) Then
                    usertoken = token
                    successLogin = True
                End If
            Catch ex As Exception

            End Try
        End If

        ' Loops until GetCredentials returns a nonzero result. -1 abandons the export; 1 puts the
        ' token in the message argument; any other nonzero value ends the loop with the token left
        ' empty.
        If Not successLogin Then
            Dim vResult As Integer = 0
            While vResult = 0
                Dim vErrMsg As String = ""
                vResult = BridgeVecteurPlus.Functions.GetCredentials(settingsFolder & "VecteurPlusSettings.dat", vErrMsg)
                If vResult = -1 Then
                    DeleteExportFiles(tempFile, excelFile)
                    Exit Sub
                ElseIf vResult = 1 Then
                    usertoken = vErrMsg
                End If
            End While
        End If

        'Is the last level of the breakdown held in the minutes
        Dim lastLevelInMinutes As Boolean = False
        Dim _globVarsLevels = Myestimate.GetGlobalVariables(0)
        For Each gv As QDAPI.Estimate.GlobalVarInfo In _globVarsLevels.Values
            ' The flag is set only when the variable's value is "YES", in any case.
            If gv.VarName.ToLower = "GLV_VPLUS_Last_Level_In_Minutes".ToLower AndAlso gv.Value.ToString.ToUpper = "YES" Then
                lastLevelInMinutes = True
                Exit For
            End If
        Next

        'Open the WBS in a grid
        Dim myWB As IWorkbook = Myestimate.GetWBSWorkbook
        ' Both sheets are read by name; expanded_boq supplies prices and quantities, and
        ' condensed_boq supplies the row links used for increment rows.
        Dim UPBSWS As IWorksheet = myWB.Sheets("expanded_boq")
        Dim UPBSWSSumup As IWorksheet = myWB.Sheets("condensed_boq")

        'Searching for hidden columns of pricing info 
        Dim hiddenCols As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
        ' Row 1 of each column from 26 onward holds a numeric identifier. The map sends that
        ' identifier to its column index, and only the first column carrying a given identifier is
        ' kept.
        For mvarCol = 26 To UPBSWS.UsedRange.ColumnCount - 1
            Dim mvarNumCol As Integer = UPBSWS.Cells(1, mvarCol).Value
            If Not hiddenCols.ContainsKey(mvarNumCol) Then
                hiddenCols.Add(mvarNumCol, mvarCol)
            End If
        Next

        'Get the validation: name of columns of amounts to get quantitities, unit price and then to multiply to get amounts. 
        Dim v As New frmSelectSourceForVPandScribe
        ' Without minutes at the last level, the minutes choices are hidden and the form shrinks
        ' by the panel's height.
        If Not lastLevelInMinutes Then
            v.PanelMinutes.Visible = False
            v.Height = v.Height - v.PanelMinutes.Height
        End If

        GetColsToFeedForms(v, UPBSWS, lastLevelInMinutes, False)

        Dim idPrice As Integer = 0
        Dim idQty As Integer = 0
        Dim colPrice As String = ""
        Dim colQty As String = ""
        v.ShowDialog()

        'Collecting values from the form 
        Dim selQtyWBS As String = ""
        Dim selPriceWBS As String = ""
        Dim selQtyMinutes As String = ""
        Dim selPriceMinutes As String = ""
        Dim selValidated As String = ""

        If Not IsNothing(v) Then
            selValidated = v._validated
            selQtyWBS = v._selectedItemQtyWBS
            selPriceWBS = v._selectedItemSellingPriceWBS
            selQtyMinutes = v._selectedItemQtyMinutes
            selPriceMinutes = v._selectedItemSellingPriceMinutes

            ' An empty validation value ends the export after the form is disposed and the
            ' temporary files are deleted.
            If selValidated = "" Then
                If Not IsNothing(v) Then
                    v.Dispose()
                    DeleteExportFiles(tempFile, excelFile)
                    Exit Sub
                End If
            Else
                If Not IsNothing(v) Then
                    v.Dispose()
                End If
            End If
        End If

        'Translating response from the choices to the index of columns
        idPrice = selPriceWBS.Substring(selPriceWBS.Length - 10).Trim
        idQty = selQtyWBS.Substring(selQtyWBS.Length - 10).Trim
        If lastLevelInMinutes Then
            ' For minutes, the column name is taken from the trimmed last 100 characters of each
            ' choice, so these choices must be at least 100 characters long.
            colPrice = selPriceMinutes.Substring(selPriceMinutes.Length - 100).Trim
            colQty = selQtyMinutes.Substring(selQtyMinutes.Length - 100).Trim
        End If

        'Loading the Excel File and get a reference to first worksheet
        Dim book As IWorkbook = Nothing
        Dim ws As IWorksheet = Nothing

        ' SpreadsheetGear loads the extracted file. A read failure is reported with its message,
        ' and the export stops after cleanup.
        Try
            book = Factory.GetWorkbook(excelFile)
            ws = book.Worksheets(0)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(My.Resources.FileCannotBeRead + vbNewLine & vbNewLine & ex.Message, My.Resources.CannotReadFromFile)
            DeleteExportFiles(tempFile, excelFile)
            Exit Sub
        End Try

        'Start a progress bar dialog to show user progress
        Dim p As New frmProgress
        p.ProgressBar.Maximum = 100
        Try
            p.LabelMain.Text = My.Resources.Initializing
            p.LabelSecond.Text = My.Resources.CollectingIdentifiers
            p.Show()
            p.Refresh()

            Dim _vplusIds As New Dictionary(Of String, String)
            ' Maps each breakdown GUID to its hex index, for the current progress statement only.
            ' Rows outside the "001" root branch are ignored, and for a duplicate GUID the first
            ' row wins.
            Dim theReader As SQLite.SQLiteDataReader = Myestimate.GetReader("SELECT BOQHexIndex, BOQGuid from Boq WHERE ProgressStatementItBelongs = " & Myestimate.ProgressStatement.ToString())
            If theReader.HasRows Then
                While theReader.Read
                    Dim _boqHexIndex = theReader.GetString(theReader.GetOrdinal("BOQHexIndex"))
                    Dim _boqGuid = theReader.GetString(theReader.GetOrdinal("BOQGuid"))

                    If _boqHexIndex.StartsWith("001") Then
                        'Taking only the root branch into account
                        If Not _vplusIds.ContainsKey(_boqGuid) Then
                            _vplusIds.Add(_boqGuid, _boqHexIndex)
                        End If
                    End If

                End While
            End If
            theReader.Close()

            Dim _levelsIds As New Dictionary(Of String, String)
            If lastLevelInMinutes Then
                Dim theMinutesReader As SQLite.SQLiteDataReader = Myestimate.GetReader("SELECT TaskIndex, LineNumber, Guid from Minutes WHERE ProgressStatementItBelongs = " & Myestimate.ProgressStatement.ToString() & " AND LineNumber > 0")
                If theMinutesReader.HasRows Then
                    While theMinutesReader.Read
                        Dim _minutesHexIndex As String = theMinutesReader.GetString(theMinutesReader.GetOrdinal("TaskIndex"))
                        Dim _boqLineNumber As Integer = theMinutesReader.GetInt32(theMinutesReader.GetOrdinal("LineNumber"))
                        Dim _boqGuid As String = theMinutesReader.GetString(theMinutesReader.GetOrdinal("Guid"))
                        Dim _globalMinutesInfo As String = _minutesHexIndex & "-" & Format(_boqLineNumber, "0000")

                        If Not _levelsIds.ContainsKey(_boqGuid) Then
                            _levelsIds.Add(_boqGuid, _globalMinutesInfo)
                        End If

                    End While
                End If
                theMinutesReader.Close()
            End If


            p.LabelMain.Text = My.Resources.Writing
            p.LabelSecond.Text = My.Resources.WritingDataToCells
            p.ProgressBar.Value = 20
            p.Refresh()
            ' An identifier that is absent from row 1 throws here, and the outer handler reports
            ' the export as failed.
            Dim colQtyWBS As Integer = hiddenCols(idQty)
            Dim colPriceWBS As Integer = hiddenCols(idPrice)

            ' Data rows start at row 4, and column 6 holds the identifier. On matched and flagged
            ' rows that same cell is then overwritten with the price; column 5 receives the
            ' quantity.
            For mvarRowDest = 4 To ws.UsedRange.RowCount - 1
                Dim mvarIdentifierCell As String = ws.Cells(mvarRowDest, 6).Text.Trim.Replace("'", "")

                ' A plain GUID present in the root-branch map is a breakdown line. Its hex index
                ' is looked up among expanded_boq rows, starting at row 12, by column 0.
                If Not mvarIdentifierCell.StartsWith("MINUTES-") AndAlso _vplusIds.ContainsKey(mvarIdentifierCell) Then
                    'The line corresponds to a line of the WBS. 
                    Dim mvarXRefIndex As String = _vplusIds(mvarIdentifierCell)

                    'Get the indexes of the cells content which must be synchronised. 
                    Dim mvarWSDetail As Boolean = False
                    For i As Integer = 12 To UPBSWS.UsedRange.RowCount - 1
                        ' When column 1 is 1, the row's own price is copied as it stands.
                        If (UPBSWS.Cells(i, 1).Value = 1) Then
                            If (UPBSWS.Cells(i, 0).Text.Trim = mvarXRefIndex) Then
                                ws.Cells(mvarRowDest, 6).Value = UPBSWS.Cells(i, colPriceWBS).Value
                                mvarWSDetail = True
                                Exit For
                            End If
                        ElseIf (UPBSWS.Cells(i, 1).Value = 0) Then
                            If (UPBSWS.Cells(i, 0).Text.Trim = mvarXRefIndex) Then
                                'Managing increment values
                                Dim mvarBUDetailOfTheIncrementValue As Integer = UPBSWS.Cells(i, 5).Value
                                Dim mvarBSDetailOfTheIncrementValue As Integer = UPBSWSSumup.Cells(mvarBUDetailOfTheIncrementValue - 1, 228).Value

                                ' The own price is used if it is a nonzero number, then the linked
                                ' row's price, and otherwise 0. In every case the row counts as
                                ' found.
                                If (UPBSWS.Cells(i, colPriceWBS).ValueType = SpreadsheetGear.ValueType.Number) AndAlso (UPBSWS.Cells(i, colPriceWBS).Value <> 0) Then
                                    ws.Cells(mvarRowDest, 6).Value = UPBSWS.Cells(i, colPriceWBS).Value
                                    mvarWSDetail = True
                                    Exit For
                                ElseIf (UPBSWS.Cells(mvarBSDetailOfTheIncrementValue - 1, colPriceWBS).ValueType = SpreadsheetGear.ValueType.Number) AndAlso (UPBSWS.Cells(mvarBSDetailOfTheIncrementValue - 1, colPriceWBS).Value <> 0) Then
                                    ws.Cells(mvarRowDest, 6).Value = UPBSWS.Cells(mvarBSDetailOfTheIncrementValue - 1, colPriceWBS).Value
                                    mvarWSDetail = True
                                    Exit For
                                Else
                                    'Case where no price, thus return 0
                                    ws.Cells(mvarRowDest, 6).Value = 0
                                    mvarWSDetail = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    Dim mvarCEDetail As Boolean = False
                    ' Quantities use the same search as prices.
                    For i As Integer = 12 To UPBSWS.UsedRange.RowCount - 1
                        If (UPBSWS.Cells(i, 1).Value = 1) Then
                            If (UPBSWS.Cells(i, 0).Text.Trim = mvarXRefIndex) Then
                                ws.Cells(mvarRowDest, 5).Value = UPBSWS.Cells(i, colQtyWBS).Value
                                mvarCEDetail = True
                                Exit For
                            End If
                        ElseIf (UPBSWS.Cells(i, 1).Value = 0) Then
                            If (UPBSWS.Cells(i, 0).Text.Trim = mvarXRefIndex) Then
                                'Managing increment values
                                Dim mvarBUDetailOfTheIncrementValue As Integer = UPBSWS.Cells(i, 5).Value
                                Dim mvarBSDetailOfTheIncrementValue As Integer = UPBSWSSumup.Cells(mvarBUDetailOfTheIncrementValue - 1, 228).Value

                                ' For increment rows, each branch writes 1, so a matched increment
                                ' row always exports a quantity of 1.
                                If (UPBSWS.Cells(i, colQtyWBS).Value <> 0) Then
                                    ws.Cells(mvarRowDest, 5).Value = 1
                                    mvarCEDetail = True
                                    Exit For
                                ElseIf (UPBSWS.Cells(mvarBSDetailOfTheIncrementValue - 1, colQtyWBS).Value <> 0) Then
                                    ws.Cells(mvarRowDest, 5).Value = 1
                                    mvarCEDetail = True
                                    Exit For
                                Else
                                    ws.Cells(mvarRowDest, 5).Value = 1
                                    mvarCEDetail = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' 999999999 marks a value the user must edit; the flag selects the warning
                    ' shown after upload.
                    If mvarWSDetail = False Then
                        'Cannot  find the line to feed 
                        ws.Cells(mvarRowDest, 6).Value = 999999999
                        spreadGearModified = True
                    End If
                    If mvarCEDetail = False Then
                        'Cannot  find the line to feed 
                        ws.Cells(mvarRowDest, 5).Value = 1
                        spreadGearModified = True
                    End If
                ElseIf lastLevelInMinutes AndAlso mvarIdentifierCell.StartsWith("MINUTES-") Then
                    ' A minutes row with empty columns 0 and 1 gets a price of 0 and is not
                    ' flagged.
                    If ws.Cells(mvarRowDest, 0).Text.Trim = "" And ws.Cells(mvarRowDest, 1).Text.Trim = "" Then
                        'This is a normal case. We just skip the test to the next row
                        ws.Cells(mvarRowDest, 6).Value = 0
                    Else
                        'Cut the prefix 
                        mvarIdentifierCell = mvarIdentifierCell.Substring(8)

                        If _levelsIds.ContainsKey(mvarIdentifierCell) Then
                            Dim theinfoMin As String = _levelsIds(mvarIdentifierCell)
                            ' The first 24 characters are the task index and characters 25 to 28
                            ' are the line number. This assumes every task index is exactly 24
                            ' characters long.
                            Dim theRowMinHex As String = theinfoMin.Substring(0, 24)
                            Dim theRowMinNumber As Integer = theinfoMin.Substring(25, 4)

                            Dim args = New Dictionary(Of String, Object)
                            ' If both choices name the same column, the second Add throws, and the
                            ' outer handler reports the export as failed.
                            args.Add(colPrice, Nothing)
                            args.Add(colQty, Nothing)

                            ' Fills the args entries with the minutes row's values for the two
                            ' chosen columns.
                            Myestimate.GetRowInfo(theRowMinHex, theRowMinNumber, QDAPI.Estimate.GetRowInfoMode.Minutes, args, True, 0, True, True, CType(0, QDAPI.Estimate.KindAndNames), True)

                            ' An entry left as Nothing converts to 0.
                            Dim thePriceValue As Double = args(colPrice)
                            Dim theQtyValue As Double = args(colQty)

                            ws.Cells(mvarRowDest, 6).Value = thePriceValue
                            ws.Cells(mvarRowDest, 5).Value = theQtyValue
                        Else
                            'We have to keep the flag error that some quantitities or amounts will need an editing to be set
                            ws.Cells(mvarRowDest, 6).Value = 999999999
                            ws.Cells(mvarRowDest, 5).Value = 999999999
                            spreadGearModified = True
                        End If
                    End If
                ElseIf ws.Cells(mvarRowDest, 0).Text.Trim = "" And ws.Cells(mvarRowDest, 1).Text.Trim = "" Then
                    ws.Cells(mvarRowDest, 6).Value = 0
                Else
                    'We have to keep the flag error that some quantitities or amounts will need an editing to be set
                    ws.Cells(mvarRowDest, 6).Value = 999999999
                    ws.Cells(mvarRowDest, 5).Value = 999999999
                    spreadGearModified = True
                End If
            Next

            p.LabelSecond.Text = My.Resources.SavingFile
            p.ProgressBar.Value = 80
            p.Refresh()

            'Save and close the file 
            book.SaveAs(excelFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            p.Dispose()

            Try
                'Update the file at the appropriate Url
                Dim __success As String = BridgeVecteurPlus.Functions.UploadQdvFile("api/prices/qdv", VPlusIdentifier, usertoken, excelFile)

                Dim ErrorInQdvExport As String = ""

                ' Success is detected by "StatusCode: 200" appearing anywhere in the returned
                ' text, in any case. 400, 401 and 404 produce a specific error message, and any
                ' other response produces a generic one.
                If Not __success.ToLower.Contains("StatusCode: 200".ToLower) Then
                    'There was an error
                    If __success.ToLower.Contains("StatusCode: 400".ToLower) Then
                        '"The file is not valid, maybe a new version of Quick Devis.NET is needed"
                        ErrorInQdvExport = My.Resources.TheFileIsInvalid
                    ElseIf __success.ToLower.Contains("StatusCode: 401".ToLower) Then
                        '"Invalid Login or Password"
                        ErrorInQdvExport = My.Resources.InvalidLoginOrPassword
                    ElseIf __success.ToLower.Contains("StatusCode: 404".ToLower) Then
                        '"The requested project doesn't exist" Cas if Update action and the project cannot be found
                        ErrorInQdvExport = My.Resources.RequestedProjectDoesntExist
                    Else
                        ErrorInQdvExport = My.Resources.CannotPushToVecteurPlus
                    End If
                End If

                ' This Exit Sub still runs the outer Finally, so the progress dialog is disposed
                ' and the files are deleted.
                If ErrorInQdvExport <> "" Then
                    MsgBox(
                        ErrorInQdvExport & vbNewLine & vbNewLine & __success,
                        MsgBoxStyle.Critical,
                        ErrorInQdvExport, CType(0, MsgBoxResult))
                    Exit Sub
                End If

                ' The upload succeeded; flagged rows add a warning that some values need editing.
                If spreadGearModified Then
                    MsgBox(
                            String.Format(My.Resources.FileCreatedWrongVPlus, vbNewLine) & _
                            vbNewLine & vbNewLine & My.Resources.FileHasBeenPushedToVecteurPlus _
                            , _
                            MsgBoxStyle.Information, My.Resources.MissingTasksOrBranches, CType(0, MsgBoxResult) _
                    )
                Else
                    MsgBox(My.Resources.FileHasBeenPushedToVecteurPlus, MsgBoxStyle.Information, "", CType(0, MsgBoxResult))
                End If

            Catch ex As Exception
                ' Upload exceptions are reported here, so they never reach the outer handler's
                ' generic export message.
                If spreadGearModified Then
                    MsgBox( _
                            String.Format(My.Resources.FileCreatedWrongVPlus, vbNewLine) & _
                            vbNewLine & vbNewLine & My.Resources.CannotPushToVecteurPlus & vbNewLine & vbNewLine & ex.Message, _
                            MsgBoxStyle.Critical, My.Resources.MissingTasksOrBranches, CType(0, MsgBoxResult))
                Else
                    MsgBox(My.Resources.CannotPushToVecteurPlus & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
                End If
            End Try

        Catch ex As Exception
            ' Catches failures from collecting identifiers through saving: database reads, missing
            ' columns or keys, cell conversions and the save itself.
            MsgBox(String.Format(My.Resources.CannotExportToVPlus, vbNewLine, ex.Message), MsgBoxStyle.Critical, My.Resources.CriticalError, CType(0, MsgBoxResult))
        Finally
            If Not IsNothing(p) Then
                p.Dispose()
            End If
            ' Runs on success, failure and the Exit Sub above.
            DeleteExportFiles(tempFile, excelFile)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes each existing path and ignores errors one path at a time, so a locked file does not
    ''' stop the others from being removed.
    ''' </summary>
    Private Sub DeleteExportFiles(ByVal ParamArray paths() As String)
        For Each path As String In paths
            Try
                If System.IO.File.Exists(path) Then System.IO.File.Delete(path)
            Catch
                'do nothing
            End Try
        Next
    End Sub

#End Region

#End Region

End Class
End Namespace
