' Connects the estimate to the SPIGAO partner application, which runs inside a separate
' application domain. DisplayContextualDocument turns the selected BoQ, project or minutes row
' into a task GUID. It looks that GUID up in a map built once from a spreadsheet stored in the
' estimate. It then calls InitializeSPIGAO to create and prepare the child domain before passing
' the project and work item IDs to a callback there. Values cross the domain boundary through
' SetData and GetData slots holding strings, and ReleaseChildDomain unloads the domain and resets
' the flag and cached IDs.
Namespace Quick_Devis.NET
Partial Public Class clPartnerApplications

    ''' <summary>
    ''' Returns True at once after a successful setup; the cached flag is cleared only by
    ''' ReleaseChildDomain.
    ''' </summary>
    Private Function InitializeSPIGAO() As Boolean
        If _SpigaoInitialized Then
            Return True
        End If

        Dim SPIGAOversMajor As Integer = 0
        Dim SPIGAOversMinor As Integer = 0
        Dim SPIGAOversBuild As Integer = 0
        Dim IULMFolder As String = ""
        ' Of the values found here, only the folder is passed on to the child domain.
        If Not GetSPIGAOFolderAndVersion(IULMFolder, SPIGAOversMajor, SPIGAOversMinor, SPIGAOversBuild) Then
            Return False
        End If

        ' The domain is reused across calls and is created only when none exists, for example
        ' after ReleaseChildDomain has set it to Nothing.
        If IsNothing(childDomain) Then
            childDomain = AppDomain.CreateDomain("SpecificDomainForSpigao")
        End If
        ' These slots must be set before the callback, because code running inside the child
        ' domain can read only values stored on that domain.
        childDomain.SetData("IULMFolder", IULMFolder)
        childDomain.SetData("EntryAssembly", "InterfaceSPIGAO.dll")

        Try
            childDomain.DoCallBack(AddressOf clPartnerAppInOtherAppDomain.InitSPIGAO)
            ' The callback reports through the SPIGAOInitialized slot: the literal YES means
            ' success, and any other text is shown to the user as the error.
            Dim ErrorInitialization As String = CStr(childDomain.GetData("SPIGAOInitialized"))
            If ErrorInitialization <> "YES" Then
                MsgBox(My.Resources.CannotInitializeSPIGAO & vbCrLf & vbCrLf & ErrorInitialization, MsgBoxStyle.Critical)
                Return False
            End If
            _SpigaoInitialized = True
            Return True
        Catch ex As Exception
            ' Exceptions raised by the callback across the domain boundary become a message and a
            ' False result instead of propagating.
            MsgBox(My.Resources.CannotAccessSPIGAO & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Private Sub DisplayContextualDocument()
        Dim SPIGAOProjectID As String = ""
        Dim bToTheLastLevel As Boolean = False
        Dim DicGlobalVariables As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) =
            Myestimate.GetGlobalVariables(0)
        Dim glv As QDAPI.Estimate.GlobalVarInfo
        For Each glv In DicGlobalVariables.Values
            ' Variable names are matched case-insensitively by lowering both sides.
            If glv.VarName.ToLower = "GLV_SPIGAO_Deal_ID".ToLower Then
                Try
                    Dim DID As Integer = CInt(glv.Value.ToString.Trim)
                Catch
                End Try
            ElseIf glv.VarName.ToLower = "GLV_SPIGAO_Project_ID".ToLower Then
                SPIGAOProjectID = glv.Value.ToString.Trim
            ElseIf glv.VarName.ToLower = "GLV_SPIGAO_Last_Level_In_Minutes".ToLower Then
                ' Only a value equal to YES, ignoring case, turns on the last-level lookup used in
                ' the minutes view.
                If glv.Value.ToString.ToLower = "YES".ToLower Then
                    bToTheLastLevel = True
                End If
            End If
        Next glv
        ' Without a project ID nothing can be shown, so the method stops before any file or domain
        ' work.
        If SPIGAOProjectID = "" Then
            MsgBox(My.Resources.CannotFindSPIGAOIdentifier, MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Dim sFileFromSPIGAO As String = "EFACD235754875EFCA7454AE64CF6093"
        Dim sTempFile As String = ""
        Dim sLocalShortFile As String = ""
        ' The GUID-to-work-item map is built once and kept; any failure resets it to Nothing so
        ' the next call retries.
        If IsNothing(_GUIDsVsSPIGAOIDs) Then
            sTempFile = System.IO.Path.GetTempFileName
            ' Both the bare temp file and this .xlsx path are deleted in the outer Finally.
            sLocalShortFile = sTempFile & ".xlsx"
            Try
                ' Extracts the file stored in the estimate under the FILES prefix plus the fixed
                ' key to the local path.
                Myestimate.GetFileAddedFromEstimate("FILES" & sFileFromSPIGAO, sLocalShortFile, True)
                _GUIDsVsSPIGAOIDs = New Dictionary(Of String, String)
                Dim w As SpreadsheetGear.IWorksheet = Nothing
                Dim wb As SpreadsheetGear.IWorkbook = Nothing
                Try
                    wb = SpreadsheetGear.Factory.GetWorkbook(sLocalShortFile)
                    w = wb.Worksheets(0)
                    ' Index of the last used row: for a used range starting at row 0 with 150
                    ' rows, rMax is 149. Any empty rows are skipped by the checks below.
                    Dim rMax As Integer = w.UsedRange.Row + w.UsedRange.RowCount - 1
                    For r As Integer = 0 To rMax
                        ' Column 0 holds the SPIGAO work item ID and column 4 the task GUID, with
                        ' apostrophes stripped. Rows missing either value are skipped, and for a
                        ' repeated GUID the first row wins.
                        Dim sSpigaoId As String = w.Cells(r, 0).Text.Trim.Replace("'", "")
                        Dim sGUIDID As String = w.Cells(r, 4).Text.Trim.Replace("'", "")
                        If sGUIDID <> "" AndAlso sSpigaoId <> "" AndAlso Not _GUIDsVsSPIGAOIDs.ContainsKey(sGUIDID) Then
                            _GUIDsVsSPIGAOIDs.Add(sGUIDID, sSpigaoId)
                        End If
                    Next r
                Catch ex As Exception
                    ' A partly filled map is dropped so it is not cached.
                    _GUIDsVsSPIGAOIDs = Nothing
                    MessageBox.Show(My.Resources.FileCannotBeRead & vbCrLf & vbCrLf & ex.Message, My.Resources.CannotReadFromFile)
                    Exit Sub
                Finally
                    If Not IsNothing(wb) Then
                        ' The workbook is closed even on Exit Sub, before the outer Finally tries
                        ' to delete the file.
                        wb.Close()
                    End If
                End Try
            Catch ex As Exception
                _GUIDsVsSPIGAOIDs = Nothing
                MsgBox(String.Format(My.Resources.CannotFindFileFromSPIGAO, vbCrLf), _
                       MsgBoxStyle.Exclamation)
                Exit Sub
            Finally
                Try
                    ' Deletion errors are ignored so cleanup cannot replace the outcome above.
                    System.IO.File.Delete(sTempFile)
                    System.IO.File.Delete(sLocalShortFile)
                Catch
                End Try
            End Try
        End If

        Dim TaskGuid As String = ""
        Try
            ' Any code other than A, B or M leaves TaskGuid empty, so the map lookup below fails.
            Dim sSel As String = frmEstimate.WhereAmI(False, False)
            If sSel = "A" Then ' ****************************************** BOQ
                Dim rSel As Integer = frmEstimate.wbViewBoQ.RangeSelection.Row
                Dim sb As String = frmEstimate.wbViewBoQ.ActiveWorksheet.Cells(rSel, 220).Text.Trim
                ' Only a 24-character hex index in column 220 is converted to a GUID.
                If sb.Length = 24 Then
                    TaskGuid = Myestimate.GetGuidFromHexIndex(sb)
                End If
            ElseIf sSel = "B" Then ' ************************************** PROJECT
                Dim rSel As Integer = frmEstimate.wbViewBoQ.RangeSelection.Row
                Dim sBoQ As String = frmEstimate.wbViewBoQ.ActiveWorksheet.Cells(rSel, 0).Text.Trim
                If sBoQ.Length <> 24 Then
                    Dim r As Integer
                    ' Walks upward to row 12 for the nearest index. For example, selecting row 40
                    ' with an index on row 35 yields row 35. If no index is found, the loop ends
                    ' on row 12's text, which then fails the length check.
                    For r = rSel To 12 Step -1
                        sBoQ = frmEstimate.wbViewBoQ.ActiveWorksheet.Cells(r, 0).Text.Trim
                        If sBoQ.Length = 24 Then
                            Exit For
                        End If
                    Next r
                End If
                If sBoQ.Length = 24 Then
                    TaskGuid = Myestimate.GetGuidFromHexIndex(sBoQ)
                End If
            ElseIf sSel = "M" Then ' ************************************** MINUTES
                Dim rSel As Integer = frmEstimate.wbViewMinutes.RangeSelection.Row
                Dim sMin As String = frmEstimate.wbViewMinutes.ActiveWorksheet.Cells(rSel, 1001).Text.Trim
                Dim lMinLevel As Integer = CInt(frmEstimate.wbViewMinutes.ActiveWorksheet.Cells(rSel, 1002).Value)
                If sMin.Length <> 24 Then
                    ' In minutes the search runs downward to the last used row and keeps the level
                    ' from the same row as the index.
                    For r As Integer = rSel To frmEstimate.wbViewMinutes.ActiveWorksheet.UsedRange.Row + frmEstimate.wbViewMinutes.ActiveWorksheet.UsedRange.RowCount - 1
                        sMin = frmEstimate.wbViewMinutes.ActiveWorksheet.Cells(r, 1001).Text.Trim
                        lMinLevel = CInt(frmEstimate.wbViewMinutes.ActiveWorksheet.Cells(r, 1002).Value)
                        If sMin.Length = 24 Then
                            Exit For
                        End If
                    Next r
                End If
                If sMin.Length = 24 Then
                    ' By default the row's own GUID is used. With the last-level option,
                    ' GetRowInfo fills the Guid entry of the values dictionary in place, in
                    ' minutes mode at the row's level.
                    If Not bToTheLastLevel Then
                        TaskGuid = Myestimate.GetGuidFromHexIndex(sMin)
                    Else
                        Dim values As New Dictionary(Of String, Object)
                        values.Add("Guid", Nothing)
                        Myestimate.GetRowInfo(sMin,
                                              lMinLevel,
                                              QDAPI.Estimate.GetRowInfoMode.Minutes,
                                              values, False, 0, True, True, , True)
                        TaskGuid = CStr(values("Guid"))
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any error while reading the selection, such as a level cell that is not numeric,
            ' ends the method with a warning.
            MsgBox("Cannot identify selection as valid SPIGAO task!", MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        ' The map is checked before initialization, so an unmatched selection never creates the
        ' child domain.
        If Not _GUIDsVsSPIGAOIDs.ContainsKey(TaskGuid) Then
            MsgBox("QDV has found no corresponding price in SPIGAO documents. Please locate your cursor on a row matching a price.", MsgBoxStyle.Exclamation, "No matching price!")
            Exit Sub
        End If
        If Not InitializeSPIGAO() Then
            Exit Sub
        End If

        Dim sWorkitemId As String = _GUIDsVsSPIGAOIDs(TaskGuid)
        Try
            ' The callback answers through the ReturnedError and Returned slots.
            childDomain.SetData("ProjectGot", SPIGAOProjectID)
            childDomain.SetData("WorkitemID", sWorkitemId)
            childDomain.DoCallBack(AddressOf clPartnerAppInOtherAppDomain.ShowTheSPIGAOBPX)
            Dim Errorvar As String = CStr(childDomain.GetData("ReturnedError"))
            Dim ReturnedVar As String = CStr(childDomain.GetData("Returned"))
            ' A non-empty ReturnedError is reported first; otherwise a non-empty Returned value is
            ' also reported as a failure, and when both are empty no message appears.
            If Errorvar = "" Then
                If ReturnedVar <> "" Then
                    MsgBox("Cannot get data from SPIGAO documents!" & vbCrLf & vbCrLf & ReturnedVar, MsgBoxStyle.Critical)
                End If
            Else
                MsgBox("Cannot get data from SPIGAO documents!" & vbCrLf & vbCrLf & Errorvar, MsgBoxStyle.Critical)
            End If
        Catch ex As Exception
            MsgBox(My.Resources.CannotAccessSPIGAO & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Unloads the child domain and clears its flag and cached IDs so the next InitializeSPIGAO
    ''' starts fresh; the GUID map is kept.
    ''' </summary>
    Private Sub ReleaseChildDomain()
        If Not IsNothing(childDomain) Then
            Try
                AppDomain.Unload(childDomain)
            Catch ex As Exception
                MsgBox(My.Resources.CannotReleaseSPIGAO & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                ' If unloading fails, the reference and flag stay as they are, so later calls keep
                ' using the existing domain.
                Exit Sub
            End Try
            _SpigaoInitialized = False
            childDomain = Nothing
            _dealGot = 0
            _projectGot = ""
        End If
    End Sub

End Class
End Namespace
