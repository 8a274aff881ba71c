' Synchronises an estimate's global variables with the project record in a project management
' database reached through the Mgmt bridge. ReadProjectData pulls the column definitions and
' current project values into "PMP_" or "MGT_" prefixed global variables, deletes prefixed
' variables that no longer match a column, and then refreshes the overhead and WBS workbooks.
' WriteProjectData first resolves and writes global variables, re-reads project data at some code
' points, and then assigns, unassigns or pushes estimate versions to the project. Both methods
' unlink the estimate by storing version -1 when the project path recorded on the server differs
' from this file's path. On any unexpected error, both offer to set
' QDAPI.Common.ProjectManagementDisabled, which later unforced calls honour by returning False.
Imports SpreadsheetGear
Imports QDManagementBridge = LorsaTro.ManagementBridge
Imports MelneRia.OData
Imports System.Data.SqlClient
Imports LorsaTro.Versioning
Imports System.Reflection
Imports LorsaTro.Common
Imports LorsaTro.Common.OData
Imports System.ComponentModel
Imports CommonResources = AlroNia.My.Resources.Resources


Partial Public Class EstimateCalculation

    Public Function ReadProjectData(codePoint As CodePoint, forced As Boolean) As Boolean


        ' A user event handler can take over the whole read; returning True here also skips the
        ' workbook refresh and the open event at the end.
        If estimate._InterfaceFrmEstimate.FireUserEvent("On_Custom_Read_From_Management") Then
            Return True
        End If
        ' The result stays True unless a step below sets it to False, so a call that needs no
        ' project handling still reports success.
        ReadProjectData = True

        ' Declared outside the Try so the generic handler can put the project name into its
        ' message.
        Dim projName As String = ""
        Dim projectID As String = ""
        Try
            If forced OrElse ProjectHandlingRequired(codePoint) Then
                Settings = estimate.MyAPI.QDVModuleSettings
                Dim vers As Integer
                estimate.GetProjectInfo(vers, projName, projectID)
                ' A version of -1 means the estimate is not linked to a project;
                ' StoreProjectInfo(-1, ...) is how the code unlinks it.
                If vers <> -1 Then
                    ' A forced read ignores the user's earlier choice to disable project
                    ' management; an unforced one stops here.
                    If forced = False AndAlso QDAPI.Common.ProjectManagementDisabled Then
                        ReadProjectData = False
                        Exit Try
                    End If

                    InitializeMgmtBridge(False)
                    If Mgmt Is Nothing Then
                        ReadProjectData = False
                        Exit Try
                    End If


                    Dim allViews As New List(Of String)


                    ' The empty view id returns the root columns; entries of format
                    ' ExpandableListOfViews are view ids whose own columns are fetched next, one
                    ' level deep only.
                    Dim columns = Mgmt.GetProjectColumns("")
                    Dim proMoCols As New Dictionary(Of String, QDAPI.ColumnDefiner)
                    For Each cold In columns.Values
                        If cold.FieldFormat = Ixdaza.CommonApi.FieldFormat.ExpandableListOfViews Then
                            allViews.Add(cold.ColumnId)
                        Else
                            ' Column ids must be unique across the root and every view, because
                            ' Dictionary.Add throws on a duplicate and that error reaches the
                            ' generic handler.
                            proMoCols.Add(cold.ColumnId, cold)
                        End If
                    Next

                    For Each view In allViews
                        columns = Mgmt.GetProjectColumns(view)
                        For Each cold In columns.Values
                            If cold.FieldFormat <> Ixdaza.CommonApi.FieldFormat.ExpandableListOfViews Then
                                proMoCols.Add(cold.ColumnId, cold)
                            End If
                        Next
                    Next

                    Dim accessibleCols As New List(Of String)

                    ' Upper-cased names of every variable a current column can produce, including
                    ' "_Localized" companions for columns with a Series; used at the end to delete
                    ' stale prefixed variables.
                    Dim validVariableNames As New List(Of String)
                    For Each colDef In proMoCols.Values
                        Dim varName As String = ""

                        If Mgmt.IsProMoPlus Then
                            ' For example, column "projects.budget" becomes "PMP_budget" in
                            ' ProMoPlus mode and "MGT_budget" otherwise.
                            varName = "PMP_" & colDef.ColumnId.Replace("projects.", "")
                        Else
                            varName = "MGT_" & colDef.ColumnId.Replace("projects.", "")
                        End If

                        Dim checkrow As DataRow = estimate.GlobalVars.Rows.Find(varName)
                        If Not validVariableNames.Contains(varName.ToUpper) Then
                            validVariableNames.Add(varName.ToUpper)
                        End If
                        If Not colDef.Series Is Nothing Then
                            If Not validVariableNames.Contains((varName & "_Localized").ToUpper) Then
                                validVariableNames.Add((varName & "_Localized").ToUpper)
                            End If

                        End If

                        ' NoEntry and OnlyEditable columns are fetched from the server;
                        ' NotEditable columns are not fetched but still get a Protected variable,
                        ' keeping any existing value; other entry modes get neither.
                        If colDef.AllowEntry = Ixdaza.CommonApi.FieldEntryForExpandableList.NoEntry OrElse colDef.AllowEntry = Ixdaza.CommonApi.FieldEntryForExpandableList.OnlyEditable Then
                            accessibleCols.Add(colDef.ColumnId)
                        ElseIf colDef.AllowEntry = Ixdaza.CommonApi.FieldEntryForExpandableList.NotEditable Then
                            If checkrow Is Nothing Then
                                Select Case colDef.FieldFormat
                                    Case Ixdaza.CommonApi.FieldFormat.DoubleDefault, Ixdaza.CommonApi.FieldFormat.DoubleGeneral
                                        estimate.WriteGlobalVariable(varName, QDAPI.Estimate.EGlobalVarType.typeDouble, 0, QDAPI.Estimate.EGlobalVarAccess.Protected, False, True)
                                    Case Ixdaza.CommonApi.FieldFormat.DateGeneral
                                        ' Seeds the date variable with Date.FromOADate(1) so the
                                        ' variable exists with the date type before any value is
                                        ' known.
                                        estimate.WriteGlobalVariable(varName, QDAPI.Estimate.EGlobalVarType.typeDate, Date.FromOADate(1), QDAPI.Estimate.EGlobalVarAccess.Protected, False, True)
                                    Case Else
                                        estimate.WriteGlobalVariable(varName, QDAPI.Estimate.EGlobalVarType.typeText, "", QDAPI.Estimate.EGlobalVarAccess.Protected, False, True)
                                End Select
                            Else
                                Select Case colDef.FieldFormat
                                    Case Ixdaza.CommonApi.FieldFormat.DoubleDefault, Ixdaza.CommonApi.FieldFormat.DoubleGeneral
                                        estimate.WriteGlobalVariable(varName, QDAPI.Estimate.EGlobalVarType.typeDouble, checkrow.Item("DoubleValue"), QDAPI.Estimate.EGlobalVarAccess.Protected, False, True)
                                    Case Ixdaza.CommonApi.FieldFormat.DateGeneral
                                        ' Dates are held in the row's DoubleValue column as OLE
                                        ' Automation numbers, so the value is converted back with
                                        ' FromOADate.
                                        estimate.WriteGlobalVariable(varName, QDAPI.Estimate.EGlobalVarType.typeDate, Date.FromOADate(CType(checkrow.Item("DoubleValue"), Double)), QDAPI.Estimate.EGlobalVarAccess.Protected, False, True)
                                    Case Else
                                        estimate.WriteGlobalVariable(varName, QDAPI.Estimate.EGlobalVarType.typeText, checkrow.Item("StringValue"), QDAPI.Estimate.EGlobalVarAccess.Protected, False, True)
                                End Select

                            End If
                        End If
                    Next

                    ' The -1 argument is passed as the version to read; only the accessible
                    ' columns collected above are requested.
                    Dim values = Mgmt.GetProjectData(New Guid(projectID), -1, accessibleCols)


                    Dim LastQDVPATH = CStr(values("projects.lastqdvpath"))
                    ' A non-empty server path that differs from this file means another estimate
                    ' file owns the project; Initial and InitialSaveAs are exempt because they are
                    ' establishing the link.
                    If LastQDVPATH <> "" And Not LorsaTro.Common.CommonUtility.IsSamePath(LastQDVPATH, estimate.FullPathOnDisk) _
                            And Not codePoint = CodePoint.Initial And Not codePoint = CodePoint.InitialSaveAs Then
                        Dim tempDirPath = IO.Path.GetTempPath.ToLower
                        ' An estimate under the temp folder is neither warned nor unlinked, and
                        ' because this sits in the If branch its variables are not updated either.
                        If Not estimate.FullPathOnDisk.ToLower.Contains(tempDirPath) Then
                            QDAPI.Common.MyMsgBoxForAPI(String.Format(CommonResources.EstimateContainsInfoToProMoProject, LastQDVPATH, vbNewLine), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, CommonResources.General_Warning)
                            Mgmt = Nothing
                            estimate.StoreProjectInfo(-1, "", "", False)
                        End If
                    Else

                        Dim validColumnNames As New List(Of String)

                        For Each Key In values.Keys.ToList

                            Dim varName As String = ""

                            If Mgmt.IsProMoPlus Then
                                varName = "PMP_" & Key.Replace("projects.", "")
                            Else
                                varName = "MGT_" & Key.Replace("projects.", "")
                            End If


                            Dim checkrow As DataRow = estimate.GlobalVars.Rows.Find(varName)

                            ' Every returned key is expected to be in proMoCols; a missing one
                            ' throws KeyNotFoundException into the generic handler.
                            Dim colDef As QDAPI.ColumnDefiner = proMoCols(Key)


                            ' Maps the column's entry mode to the variable's access level,
                            ' defaulting to Edit for any mode not listed.
                            Dim accessLevel As QDAPI.Estimate.EGlobalVarAccess = QDAPI.Estimate.EGlobalVarAccess.Edit
                            Select Case colDef.AllowEntry
                                Case Ixdaza.CommonApi.FieldEntryForExpandableList.NoEntry
                                    accessLevel = QDAPI.Estimate.EGlobalVarAccess.ReadOnly
                                Case Ixdaza.CommonApi.FieldEntryForExpandableList.NotEditable
                                    accessLevel = QDAPI.Estimate.EGlobalVarAccess.Protected
                                Case Ixdaza.CommonApi.FieldEntryForExpandableList.OnlyEditable
                                    accessLevel = QDAPI.Estimate.EGlobalVarAccess.Edit
                            End Select

                            If colDef.AllowEntry = Ixdaza.CommonApi.FieldEntryForExpandableList.NoEntry Or colDef.AllowEntry = Ixdaza.CommonApi.FieldEntryForExpandableList.NotEditable Or colDef.AllowEntry = Ixdaza.CommonApi.FieldEntryForExpandableList.OnlyEditable Then

                                If Not checkrow Is Nothing Then
                                    ' Keeps the existing row's VarName spelling instead of the
                                    ' freshly built name.
                                    varName = checkrow.Item("VarName")
                                End If

                                Select Case colDef.FieldFormat
                                    Case Ixdaza.CommonApi.FieldFormat.DoubleDefault, Ixdaza.CommonApi.FieldFormat.DoubleGeneral
                                        If values(Key) Is Nothing Then
                                            ' A null numeric value becomes 0, and a non-numeric
                                            ' one is written as 0 as well, e.g. "abc" is stored as
                                            ' 0.
                                            values(Key) = 0
                                        End If
                                        estimate.WriteGlobalVariable(varName, QDAPI.Estimate.EGlobalVarType.typeDouble, If(IsNumeric(values(Key)), values(Key), 0), accessLevel, False, True)

                                    Case Ixdaza.CommonApi.FieldFormat.TextDefault, Ixdaza.CommonApi.FieldFormat.OneLine
                                        If values(Key) Is Nothing Then
                                            values(Key) = ""
                                        End If
                                        estimate.WriteGlobalVariable(varName, QDAPI.Estimate.EGlobalVarType.typeText, values(Key).ToString, accessLevel, False, True)
                                        If Not colDef.Series Is Nothing Then
                                            ' The Series maps a stored key to its display text;
                                            ' the companion variable is only written when the
                                            ' current value is a known key, and it is always
                                            ' ReadOnly.
                                            If colDef.Series.Keys.Contains(values(Key).ToString) Then
                                                estimate.WriteGlobalVariable(varName & "_Localized", QDAPI.Estimate.EGlobalVarType.typeText, colDef.Series(values(Key).ToString), QDAPI.Estimate.EGlobalVarAccess.ReadOnly, False, True)
                                            End If
                                        End If
                                    Case Ixdaza.CommonApi.FieldFormat.DateGeneral
                                        If values(Key) Is Nothing Then
                                            ' A null date gets a fixed default date; any non-Date
                                            ' value is skipped and leaves the variable unchanged.
                                            values(Key) = #1/1/1900#
                                        End If
                                        If TypeOf values(Key) Is Date Then
                                            estimate.WriteGlobalVariable(varName, QDAPI.Estimate.EGlobalVarType.typeDate, values(Key), accessLevel, False, True)
                                        End If
                                    Case Ixdaza.CommonApi.FieldFormat.CheckBox
                                        If values(Key) Is Nothing Then
                                            values(Key) = False
                                        End If
                                        If TypeOf values(Key) Is Boolean Then
                                            ' Booleans are stored as text, giving "True" or
                                            ' "False".
                                            estimate.WriteGlobalVariable(varName, QDAPI.Estimate.EGlobalVarType.typeText, DirectCast(values(Key), Boolean).ToString, accessLevel, False, True)
                                        End If

                                End Select
                            End If

                        Next

                        ' Collects variables to delete rather than deleting inside the loop, since
                        ' removing rows while enumerating GlobalVars.Rows would break the
                        ' enumeration.
                        Dim importRanges As New List(Of String)

                        For Each row As DataRow In estimate.GlobalVars.Rows
                            Dim varName = CStr(row.Item("VarName"))
                            ' Only variables with the prefix of the current mode are considered; a
                            ' "MGT_" variable survives in ProMoPlus mode, and any matching
                            ' variable not produced by a current column is removed.
                            If (varName.StartsWith("PMP_") AndAlso Mgmt.IsProMoPlus) OrElse (varName.StartsWith("MGT_") AndAlso Not Mgmt.IsProMoPlus) Then
                                If Not validVariableNames.Contains(varName.ToUpper) Then
                                    importRanges.Add(varName)
                                End If
                            End If
                        Next

                        For Each vname In importRanges
                            estimate.DeleteGlobalVariable(vname)
                        Next
                        ' Called once after all writes and deletions so the change is signalled a
                        ' single time.
                        estimate.GlobalVarsChanged()

                    End If
                End If
            End If
        Catch ex As QDManagementBridge.ProjectVersionNotExistException
            ' The linked project version is gone on the server, so the estimate is unlinked rather
            ' than left pointing at it.
            QDAPI.Common.MsgBox(CommonResources.ProjectNoLongerExists, MsgBoxStyle.Information, CommonResources.General_Information)
            Mgmt = Nothing
            estimate.StoreProjectInfo(-1, "", "", False)
        Catch ex As Exception
            ' Once the user has chosen to disable project management, later failures return False
            ' silently.
            If Not QDAPI.Common.ProjectManagementDisabled Then
                Dim sourceString = ""
                ' The project name is shown only when the error came from the management bridge
                ' assembly.
                If ex.Source = "LorsaTro.ManagementBridge" Then
                    sourceString = " (" & projName & ") "
                End If
                If QDAPI.Common.MyMsgBoxForAPI(CommonResources.CannotConnectQDVManagementDbase & sourceString & vbCrLf & ex.Message & vbCrLf &
                        CommonResources.YouCanPreventConnection & vbCrLf & vbCrLf &
                        CommonResources.DoYouWantToPrevent, MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                        CommonResources.CannotConnect, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                    QDAPI.Common.ProjectManagementDisabled = True
                End If
            End If
            ReadProjectData = False
        End Try

        ' Runs after the Try whatever its outcome, including Exit Try, so both workbooks always
        ' reflect the current global variables.
        estimate.FillWorkBookWithGlobalVariables(estimate.GetOverheadWorkbook())
        estimate.FillWorkBookWithGlobalVariables(estimate.GetWBSWorkbook)


        ' The scenario comment and the after-read event run on Open even when the read failed or
        ' was skipped.
        If codePoint = CodePoint.Open Then
            Dim scenarioActual = estimate.GetCurrentScenarioName()
            estimate.setScenarioCommentToQuantityColumn(scenarioActual)

            estimate._InterfaceFrmEstimate.FireUserEvent("On_Open_Estimate_After_Read_Management")
        End If


    End Function


    ''' <summary>
    ''' Returns True for completed or deliberately skipped work and False when a forced write had
    ''' variable errors, the read failed, the connection failed unforced-disabled, or an exception
    ''' occurred.
    ''' </summary>
    Public Function WriteProjectData(codePoint As CodePoint, forced As Boolean, Optional ErrorGlobalVars As List(Of String) = Nothing) As Boolean

        ' When blobs are not stored, nothing is written to the project either.
        If estimate.DoNotStoreBlobs Then Return True
        If estimate._InterfaceFrmEstimate.FireUserEvent("On_Custom_Write_To_Management") Then
            Return True
        End If

        Dim projName As String = ""

        Try

            Settings = estimate.MyAPI.QDVModuleSettings


            Select Case codePoint
                ' Code points 0 through 2 also write the SYS global variables before the main
                ' loop.
                Case 0 To 2
                    WriteSYSGlobalVariables()
            End Select

            For i As Integer = 1 To 10
                'if an import variable has another import variable as value then some write orders perhaps are
                'processed before the necessary updates had been made. Thus process usually two times until all
                'variables have been written


                estimate.FillWorkBookWithGlobalVariables(estimate.GetOverheadWorkbook())
                If Not ErrorGlobalVars Is Nothing Then
                    'write global errors after last run again because only this data is read in management module
                    'otherwise progress statement could be rejected as not all vars are filled
                    ErrorGlobalVars.Clear()

                End If
                ' The loop repeats while WriteGlobalVars returns True and stops at its first
                ' False, with ten passes as the upper bound.
                If Not WriteGlobalVars(False, codePoint <> CodePoint.Calculation, ErrorGlobalVars) Then
                    Exit For
                End If
            Next
            ' A forced write aborts before any project push if the final pass left variable
            ' errors.
            If forced AndAlso Not ErrorGlobalVars Is Nothing AndAlso ErrorGlobalVars.Count > 0 Then
                Return False
            End If

            estimate.FillWorkBookWithGlobalVariables(estimate.GetWBSWorkbook)

            ' Without force, the remaining project steps only run at code points that
            ' ProjectHandlingRequired selects.
            If forced = False AndAlso Not ProjectHandlingRequired(codePoint) Then Return True

            Select Case codePoint
                Case 0, CodePoint.Saving
                    ' At code point 0 and on saving, project values are read back first, which
                    ' also performs the path check and stale-variable cleanup; a failed read stops
                    ' the write.
                    If Not ReadProjectData(codePoint, forced) Then Return False
            End Select

            ' A user profile without project data rights skips the push unless forced.
            If forced = False AndAlso estimate.UserProfile.ProjectData = False Then
                Return True
            End If


            Dim vers As Integer

            Dim projectID As String = ""

            estimate.GetProjectInfo(vers, projName, projectID)
            If vers = -1 Then
                ' The warning only appears for code point 0, the same code point that gets the
                ' success message at the end.
                If codePoint = 0 Then
                    QDAPI.Common.MyMsgBoxForAPI(CommonResources.EstimateNotLinkedToProject, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, CommonResources.General_Warning)

                End If
                Return True
            End If

            If forced = False AndAlso QDAPI.Common.ProjectManagementDisabled Then
                Return False
            End If
            InitializeMgmtBridge(False)
            If Mgmt Is Nothing Then
                If codePoint = 0 Then
                    QDAPI.Common.MyMsgBoxForAPI(CommonResources.ConnectionToProjectNotPossible, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, CommonResources.General_Warning)
                End If

                ' Unforced calls treat a missing connection as a skip and return True; forced
                ' calls return False.
                Return forced = False
            End If

            Dim actVersionNr = estimate.GetVersionNr

            Dim accessibleCols As New List(Of String)
            accessibleCols.Add("projects.lastqdvpath")
            accessibleCols.Add("projects.projectver")

            Dim values = Mgmt.GetProjectData(New Guid(projectID), -1, accessibleCols)
            Dim LastQDVPATH = CStr(values("projects.lastqdvpath"))
            ' The server's stored version count, compared below with the estimate's own version
            ' number to decide what to purge.
            Dim projVer As Integer = CType(values("projects.projectver"), Integer)

            Dim tempDirPath = IO.Path.GetTempPath.ToLower

            ' An estimate in the temp folder is never pushed, which keeps temporary copies from
            ' claiming the project.
            If estimate.FullPathOnDisk.ToLower.Contains(tempDirPath) Then
                If codePoint = 0 Then
                    QDAPI.Common.MyMsgBoxForAPI(CommonResources.EstimateInTempDir, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, CommonResources.General_Warning)
                End If
                Return True
            End If


            ' Same ownership check as in ReadProjectData, but here there is no temp-folder
            ' exemption at this point because temp files already returned above.
            If LastQDVPATH <> "" And Not LorsaTro.Common.CommonUtility.IsSamePath(LastQDVPATH, estimate.FullPathOnDisk) And Not codePoint = CodePoint.Initial And Not codePoint = CodePoint.InitialSaveAs Then
                QDAPI.Common.MyMsgBoxForAPI(String.Format(CommonResources.EstimateContainsInfoToProMoProject, LastQDVPATH, vbNewLine), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, CommonResources.General_Warning)
                Mgmt = Nothing
                estimate.StoreProjectInfo(-1, "", "", False)
                Return True
            End If
            ' The same two variables are handed to every UpdateProjectData call below.
            Dim DocStatement As List(Of String) = Nothing

            Dim ProgressStatement As Dictionary(Of String, QDAPI.ColumnDefiner) = Nothing

            Select Case codePoint
                Case CodePoint.Initial
                    Mgmt.AssignProject(New Guid(projectID), estimate.FullPathOnDisk)
                Case CodePoint.Unassign
                    Mgmt.UnAssignProject(New Guid(projectID))
                Case Else
                    If codePoint = CodePoint.InitialSaveAs Then
                        Mgmt.AssignProject(New Guid(projectID), estimate.FullPathOnDisk)
                        ' After InitialSaveAs assigns the project, versions are only pushed if the
                        ' version is frozen or saving requires project handling.
                        If Not estimate.VersionFrozen AndAlso Not ProjectHandlingRequired(CodePoint.Saving) Then Return True
                    End If
                    Dim versions = Mgmt.GetProjectVersions(New Guid(projectID))
                    If actVersionNr > 0 Then
                        ' Pushes earlier versions missing on the server, or all of them when
                        ' AllVersionsMustBePushed is set; e.g. actVersionNr 3 with server versions
                        ' {0, 2} considers only version 1, and only if it has a progress statement
                        ' above 0.
                        For i As Integer = 0 To actVersionNr - 1
                            If versions.Contains(i) = False OrElse estimate.AllVersionsMustBePushed Then
                                Dim StatementOfVersion = estimate.GetProgressStatementOfVersion(i)
                                If StatementOfVersion > 0 Then
                                    UpdateProjectData(StatementOfVersion, i, projectID, DocStatement, ProgressStatement, False)
                                End If
                            End If
                        Next
                    End If

                    ' Cleared after the catch-up loop so a full re-push happens once.
                    estimate.AllVersionsMustBePushed = False

                    If actVersionNr < projVer Then
                        ' Drops server versions the estimate no longer has; e.g. actVersionNr 2
                        ' and projVer 5 purge versions 2 through 4 before version 2 is written
                        ' again.
                        Mgmt.PurgeProjectHistory(New Guid(projectID), actVersionNr, projVer - 1)
                    End If
                    ' The current version is pushed with a statement number of 0, unlike the
                    ' catch-up loop which passes each version's progress statement.
                    UpdateProjectData(0, actVersionNr, projectID, DocStatement, ProgressStatement, False)

                    If codePoint = 0 Then
                        QDAPI.Common.MyMsgBoxForAPI(CommonResources.SynchronisationSuccessfull, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, CommonResources.General_Information)
                    End If
            End Select
            Return True

        Catch ex As Exception
            ' Same recovery as in ReadProjectData: the user may disable project management for
            ' later unforced calls.
            If Not QDAPI.Common.ProjectManagementDisabled Then
                Dim sourceString = ""
                If ex.Source = "LorsaTro.ManagementBridge" Then
                    sourceString = " (" & projName & ") "
                End If
                If QDAPI.Common.MyMsgBoxForAPI(CommonResources.CannotConnectQDVManagementDbase & sourceString & vbCrLf & ex.Message & vbCrLf &
                        CommonResources.YouCanPreventConnection & vbCrLf & vbCrLf &
                        CommonResources.DoYouWantToPrevent, MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                        CommonResources.CannotConnect, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                    QDAPI.Common.ProjectManagementDisabled = True
                End If
            End If
            Return False
        End Try

    End Function


End Class
