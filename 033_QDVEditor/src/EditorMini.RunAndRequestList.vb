' Runs the mini-macro request being edited and manages the list of saved requests in this editor
' form. Proceed does most of the work: after CheckMacro validates language, code and scope, it
' either runs an already compiled DLL for the request or wraps the edited code in the class
' declaration and class end text, converts it to VB, compiles and runs it, then reports compiler,
' global or runtime errors. During each run ProgressTick is attached to the owner's progress event
' and polls requestExecutionAborted, which the stop button sets, so the user can interrupt. The
' scope tree handlers set _scope, _AddDbOfEstimate and _AddOverheadMinute, which CheckMacro and
' both run paths read, while the list handlers open, rename and delete requests and keep
' FileIsDirty current.
Imports System.Text
Imports System.IO
Imports System.Windows.Forms
Imports Ixdaza.UserApi
Imports System.CodeDom.Compiler
Imports System.Drawing
Imports QDAPI
Imports LorsaTro.Common
Imports QDVUserAPI
Imports Veldevik.Editor
Imports Ixdaza.Macro
Imports System.Security.AccessControl
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Elegant.Ui
Partial Public Class EditorMini
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' EventName is the selected event's canonical name in events-manager mode and empty otherwise.
    ''' In run context the form closes at the end whatever the outcome, except when code conversion
    ''' returns "CANCEL".
    ''' </summary>
    Private Sub Proceed(ByVal EventName As String)

        ' Cleared first so ShowAnomaliesIfAny reacts only to anomalies set after this point.
        Anomalies = Nothing

        ' Set only when the compiled DLL returns code 9; a later successful compile-and-run then
        ' also saves the macro.
        Dim QuitApplication As Boolean = False

        If CheckMacro() Then

            If ContextIsForRun Then

                Dim PreventExitApp As Boolean = False

                ' The precompiled request is MacroPath, then the macro ID, then ".dll", with
                ' nothing inserted between them. When that file is missing, execution falls
                ' through to compiling the edited code.
                Dim dllName As String = _MacroProject.MacroPath & _MacroID & ".dll"

                If File.Exists(dllName) Then
                    Dim errorList() As String = Nothing

                    ' The context's cancel flag and user object are reset before the run, so
                    ' nothing left on them from an earlier run reaches this one.
                    Dim context As Ixdaza.UserApi.ICommonCallingContext = MacroOwner.GetContextForUserMacros("Called_From_Run_Request",
                                                                                                          False,
                                                                                                          False)
                    context.MustCancel = False
                    context.UserDefinedObject = Nothing

                    progTick.Visible = True
                    If ContextIsForRun Then ProgressBar1.Visible = True

                    Dim ErrCode As Integer
                    ' The stop button and progress handler are live only for the duration of the
                    ' call. The Finally block detaches the handler and clears the abort flag even
                    ' if the run throws, so a later run does not start already aborted or get each
                    ' tick twice.
                    Try
                        requestExecutionAborted = False
                        ButtonStopRequest.Visible = True
                        ButtonStopRequest.Focus()
                        AddHandler MacroOwner.ExecutionProgressTick, AddressOf ProgressTick
                        ErrCode = MacroOwner.RunCompiledNormalOrMiniMacro(dllName,
                                                             _scope,
                                                             _AddDbOfEstimate,
                                                             _AddOverheadMinute,
                                                             True,
                                                             "",
                                                             False,
                                                             errorList,
                                                             context,
                                                             True,
                                                             False)
                    Finally
                        RemoveHandler MacroOwner.ExecutionProgressTick, AddressOf ProgressTick
                        ButtonStopRequest.Visible = False
                        requestExecutionAborted = False
                    End Try

                    'Quick Devis application will quit in case of infamous "QuitApplication = True"
                    'because a major bug which cannot be debugged has occured.
                    If ErrCode = 0 Then
                        ' Code 0 means success: written cells are shown and the owner is notified,
                        ' the same as after a successful compile-and-run below.
                        ShowCellsWritten()
                        MacroOwner.OnAfterMiniMacroExecute(True, IsEventsManagerMode)
                    ElseIf ErrCode = 9 Then
                        ' Code 9 skips the close below and falls through to recompiling the edited
                        ' code, with QuitApplication set.
                        PreventExitApp = True
                    End If

                    ' Every code except 9 ends here. The first reported error, if any, is shown,
                    ' anomalies are checked and the form closes without compiling.
                    If Not PreventExitApp Then
                        If IsNothing(errorList) = False Then
                            Dim tmpMsg As String = ""
                            tmpMsg = errorList(0)
                            MsgBox(String.Format(My.Resources.ErrorsReportedMacro, _MacroProject.MacroName,
                                                 vbCrLf, tmpMsg), MsgBoxStyle.Critical, "")
                        End If
                        ShowAnomaliesIfAny()
                        FileIsDirty = False
                        Me.Close()
                        Exit Sub
                    Else
                        QuitApplication = True
                    End If
                End If
            End If

            ' The button image tracks the outcome: grey while compiling, rose on compiler errors
            ' and green on success. The global-message and runtime-error branches leave it grey.
            btnProceed.Image = My.Resources.ApplicationButtonStyleGrey

            lvErrors.Items.Clear()

            ' The full source is class declaration, converted body, then class end. sBefore ends
            ' up holding all of it and is what gets compiled and copied to the clipboard.
            Dim sBefore As New StringBuilder
            sBefore.Append(tsClassDeclaration.Text)
            sBefore.AppendLine()

            Dim sAfter As New StringBuilder
            sAfter.Append(tsClassEnd.Text)
            sAfter.AppendLine()

            Dim sText As New StringBuilder
            sText.Append(GetEditedMacroCodeEng())
            sText.AppendLine()

            'Here we unroll, if we must, the loops to increase performance
            MacroOwner.SpeedUpMiniMacroCode(sText, sBefore, sAfter)

            Dim nativeCodeToAppend As String = ""

            nativeCodeToAppend = sText.ToString()

            nativeCodeToAppend = MacroOwner.MiniMacroProcessor.ConvertMiniMacroCodeToVB(nativeCodeToAppend, FieldList, GlobalVariables)

            ' The converter returns the literal "CANCEL" to abort. The sub then returns before
            ' compiling, leaving the button grey and the form open, and skips ShowAnomaliesIfAny.
            If nativeCodeToAppend = "CANCEL" Then
                Exit Sub
            End If

            sBefore.Append(nativeCodeToAppend)
            sBefore.AppendLine()
            sBefore.Append(sAfter)

            Dim CanFloat As Boolean = False

            ' Disabled during compile and run so that clicks pumped by DoEvents in ProgressTick
            ' cannot re-enter Proceed through this button. It is re-enabled once the outcome has
            ' been reported.
            btnProceed.Enabled = False
            progTick.Visible = True
            If ContextIsForRun Then ProgressBar1.Visible = True

            Dim errorList2() As String = Nothing

            Dim errors As CompilerErrorCollection = Nothing

            ' Cleared before compiling so that a non-empty global message afterwards belongs to
            ' this run and selects the second error branch below.
            ErrorHandling.EmptyGlobalErrorMessage()

            Try
                requestExecutionAborted = False
                ButtonStopRequest.Visible = True

                ButtonStopRequest.Focus()

                AddHandler MacroOwner.ExecutionProgressTick, AddressOf ProgressTick

                ' errors and errorList2 are read after the call. The branches below check compiler
                ' errors first, then the global message, then runtime errors, and the run counts
                ' as a success only when all three are empty.
                MacroOwner.CompileAndRunMiniMacro(_MacroName,
                                                           _scope,
                                                           sBefore.ToString(),
                                                           _MacroID,
                                                           errorList2,
                                                           _AddDbOfEstimate,
                                                           _AddOverheadMinute,
                                                           "",
                                                           IsEventsManagerMode,
                                                           EventName, errors, False)

            Finally
                RemoveHandler MacroOwner.ExecutionProgressTick, AddressOf ProgressTick
                ButtonStopRequest.Visible = False
                requestExecutionAborted = False
            End Try

            If errors.Count > 0 Then
                ' Display the compilation errors

                progTick.Visible = False

                ProgressBar1.Visible = False

                ' DefaultButton2 puts the focus on No, so copying the generated source needs an
                ' explicit Yes. A clipboard failure is reported in a message box rather than
                ' thrown.
                If QDAPI.Common.MsgBox(My.Resources.ErrorOccured & vbCrLf & vbCrLf &
                IIf(ErrorHandling.GetGlobalErrorMessage <> "", ErrorHandling.GetGlobalErrorMessage & vbCrLf & vbCrLf, "") &
                My.Resources.CheckMessageList & vbCrLf & vbCrLf &
                My.Resources.CopyNativeCode, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, My.Resources.ErrorWarning, MsgBoxResult.No) = vbYes Then
                    Try
                        Clipboard.SetText(sBefore.ToString)
                        MsgBox(My.Resources.NativeCodeCopied, MsgBoxStyle.Information)
                    Catch ex As Exception
                        MsgBox(My.Resources.UnableToCopyToClopboard & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                    End Try
                End If

                btnProceed.Image = My.Resources.ApplicationButtonStyleRose

                ' nbOffset is the number of line breaks before the "'Custom lines start here"
                ' marker, searched without case. For example, four lines above the marker give
                ' nbOffset 4 and colNumber 9. With no marker it stays 0 and colNumber is 5.
                Dim nbOffset As Integer = 0

                ' Lower-casing both the code and the marker makes the search case-insensitive.
                ' InStr is 1-based, so the loop counts line feeds from the first character through
                ' the first character of the marker.
                Dim lowerCode As String = sBefore.ToString.ToLower
                Dim markerPosition As Integer = InStr(lowerCode, "'Custom lines start here".ToLower)
                If markerPosition > 0 Then
                    For i As Integer = 1 To markerPosition
                        Dim currentChar As String
                        currentChar = Mid(lowerCode, i, 1)
                        If currentChar = vbLf Then
                            nbOffset += 1
                        End If

                    Next

                End If

                ' Each compiler error goes into the error list. Its line is raised to at least 1,
                ' and every error gets the same column.
                For Each err As CompilerError In errors
                    Dim ErrorText As String = err.ErrorText
                    Dim lineNumber As Integer = err.Line
                    Dim colNumber As Integer = 1 + nbOffset + 4

                    If lineNumber < 1 Then lineNumber = 1
                    Dim anomItem As IDictionary(Of String, EventMacro) = Nothing
                    ' In events-manager mode the edited code is parsed into its events again for
                    ' every error, so FillBuildError can relate the error to an event. Otherwise
                    ' anomItem stays Nothing.
                    If IsEventsManagerMode Then
                        anomItem = EventMacro.ParseUnifiedEventsMacro(GetEditedMacroCodeEng)
                    End If

                    FillBuildError(lineNumber, colNumber, ErrorText & " (" & My.Resources.SeeLine & " " & lineNumber.ToString & ")", err, anomItem)
                Next

            ElseIf ErrorHandling.GetGlobalErrorMessage <> "" Then 'Global configured error (not related to the compiler)
                If QDAPI.Common.MsgBox(My.Resources.ErrorsWhileExecuting & vbCrLf & vbCrLf &
                ErrorHandling.GetGlobalErrorMessage & vbCrLf & vbCrLf &
                My.Resources.CopyNativeCode, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, My.Resources.ErrorWarning, MsgBoxResult.No) = MsgBoxResult.Yes Then
                    Try
                        Clipboard.SetText(sBefore.ToString)
                        MsgBox(My.Resources.NativeCodeCopied, MsgBoxStyle.Information)
                    Catch ex As Exception
                        MsgBox(My.Resources.UnableToCopyToClopboard & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                    End Try
                End If
            ElseIf IsNothing(errorList2) = False Then
                Dim tmpMsg As String = ""
                tmpMsg = errorList2(0)
                ' Only the first runtime message is shown in full, followed by the offer to copy
                ' the generated source.
                If QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorStackReportsErrors, UBound(errorList2) + 1.ToString) & vbCrLf & vbCrLf & tmpMsg & vbCrLf & vbCrLf &
                    My.Resources.CopyNativeCode, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, My.Resources.ErrorWarning, MsgBoxResult.No) = MsgBoxResult.Yes Then
                    Try
                        Clipboard.SetText(sBefore.ToString)
                        MsgBox(My.Resources.NativeCodeCopied, MsgBoxStyle.Information)
                    Catch ex As Exception
                        MsgBox(My.Resources.UnableToCopyToClopboard & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                    End Try
                End If
            Else
                btnProceed.Image = My.Resources.ApplicationButtonStyleGreen
                CanFloat = True 'Only if there's no error and execution is success, cancellation will be logged in context macros
            End If

            ' Progress is reset and hidden and the button re-enabled on every outcome that gets
            ' past the "CANCEL" check.
            progTick.Value = 0
            ProgressBar1.Value = 0
            btnProceed.Enabled = True
            progTick.Visible = False
            ProgressBar1.Visible = False

            ' Written cells are shown and the owner notified only on full success. If
            ' QuitApplication is set because the DLL returned 9, the macro is also saved in the
            ' mode's format: events or micro-language.
            If CanFloat = True Then
                ShowCellsWritten()
                MacroOwner.OnAfterMiniMacroExecute(True, IsEventsManagerMode)

                If QuitApplication Then
                    If IsEventsManagerMode Then
                        _MacroProject.SaveMacro(False, MacroProject.SaveMode.SaveAsEvents)
                    Else
                        _MacroProject.SaveMacro(False, MacroProject.SaveMode.SaveAsMicroLanguage)
                    End If
                End If
            End If
        End If
        ' Reached on every path that did not return early, including a failed CheckMacro.
        ' ShowAnomaliesIfAny may close the form itself.
        ShowAnomaliesIfAny()

        ProgressBar1.Visible = False

        ' In run context the form closes after any attempt, with FileIsDirty cleared first, the
        ' same as the DLL path above.
        If ContextIsForRun Then
            FileIsDirty = False
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Only a non-empty Anomalies dictionary calls ClosingWindow, which reports back through
    ''' cancelClose. The form closes unless closing was cancelled. A cancelled close and an empty
    ''' dictionary both reset Anomalies to Nothing, so the same anomalies are not handled twice.
    ''' </summary>
    Private Sub ShowAnomaliesIfAny()

        If IsNothing(Anomalies) = False Then
            If Anomalies.Keys.Count > 0 Then
                Dim cancelClose = False
                ClosingWindow(cancelClose)

                If cancelClose = False Then
                    Me.Close()
                Else
                    Anomalies = Nothing
                End If
            Else
                Anomalies = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' In events-manager mode nothing runs until an event is selected in LstEvents. Its canonical
    ''' name is passed on to compilation.
    ''' </summary>
    Private Sub btnProceed_Click(sender As Object, e As System.EventArgs) Handles btnProceed.Click
        If IsEventsManagerMode Then
            Dim selectedEventItem = TryCast(LstEvents.SelectedItem, EventListItem)

            If selectedEventItem IsNot Nothing Then
                Proceed(selectedEventItem.CanonicalName)
            End If

        Else
            Proceed("")
        End If
    End Sub

    ''' <summary>
    ''' The owner calls this on ExecutionProgressTick while a request runs. exitRequested is set to
    ''' True to ask the running code to stop once the stop button has been clicked. This handler
    ''' never sets it back to False.
    ''' </summary>
    Private Sub ProgressTick(ByVal currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean)
        ' Maximum is set before Value so the new value is measured against the new range.
        ' currentTick is converted from Decimal when it is assigned.
        progTick.Maximum = maxTick

        If ContextIsForRun Then ProgressBar1.Maximum = maxTick

        progTick.Value = currentTick

        If ContextIsForRun Then ProgressBar1.Value = currentTick

        progTick.PerformLayout()

        If ContextIsForRun Then ProgressBar1.PerformLayout()

        'This calls recurrently this sub through click button Run to stop etc...
        Application.DoEvents()
        ' ButtonStopRequest_Click can set this flag during the DoEvents call above.
        If requestExecutionAborted Then
            exitRequested = True
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns False with a message when no UI language is set or the editor is empty. If there is
    ''' no scope and neither add-on flag is set, non-events mode asks whether to proceed: Yes sets
    ''' scope "001", checks the "Hat" and "Base" nodes and sets both flags; No switches to the scope
    ''' tab. Events-manager mode proceeds without a scope.
    ''' </summary>
    Private Function CheckMacro() As Boolean
        If uiLang = "" Then
            System.Windows.Forms.MessageBox.Show(My.Resources.NoLanguageSet, My.Resources.LanguageMissing, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return False

        ElseIf edit.Source.Text = "" Then
            System.Windows.Forms.MessageBox.Show(My.Resources.NoCode, My.Resources.CodeMissing, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return False
        ElseIf _scope = "" And _AddDbOfEstimate = False And _AddOverheadMinute = False Then
            If Not IsEventsManagerMode Then
                If QDAPI.Common.MsgBox(String.Format(My.Resources.SelectScope, vbCrLf), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, My.Resources.ScopeMissing, MsgBoxResult.No) <> MsgBoxResult.Yes Then
                    tbTabs.SelectedTab = TabScope
                    Return False
                Else
                    _scope = "001"

                    For Each node As TreeNode In TreeView2.Nodes
                        ' These nodes are checked in code, and TreeView2_AfterCheck ignores such
                        ' checks because their action is Unknown, so both flags are also set here
                        ' directly.
                        Select Case node.Tag
                            Case "Hat"
                                _AddOverheadMinute = True
                                node.Checked = True
                            Case "Base"
                                _AddDbOfEstimate = True
                                node.Checked = True
                        End Select
                    Next
                    LblScope.Text = GetEntireMacroOwnerText()
                    Return True
                End If
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Handles trScope. The node tag, cut by Nozero, becomes _scope. The label shows the
    ''' whole-owner text for "001", stays blank for an empty result and shows the node text
    ''' otherwise.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles trScope.AfterSelect
        Dim sv As String

        Dim selectedNode As TreeNode = trScope.SelectedNode

        sv = Nozero(selectedNode.Tag)

        Dim tempItem As ListViewItem = New ListViewItem
        tempItem.Text = selectedNode.Text
        tempItem.Tag = sv
        LblScope.Text = IIf(sv.ToString = "001", GetEntireMacroOwnerText, IIf(sv.ToString = "", "", selectedNode.Text))
        _scope = sv
    End Sub

    ''' <summary>
    ''' Keeps the first 24 characters of the tag, then cuts it just before the first "000". For
    ''' example, "001004000000000000000000" becomes "001004" and "001000000000000000000000" becomes
    ''' "001". A tag shorter than 24 characters makes Substring throw ArgumentOutOfRangeException.
    ''' After one cut the prefix holds no "000", so the loop runs at most once.
    ''' </summary>
    Private Function Nozero(ByVal ScopeLevel As String) As String
        Dim trimmedLevel As String

        trimmedLevel = ScopeLevel.ToString.Substring(0, 24)

        While InStr(trimmedLevel, "000") <> 0
            trimmedLevel = trimmedLevel.Substring(0, InStr(trimmedLevel, "000") - 1)
        End While
        Return trimmedLevel

    End Function

    ''' <summary>
    ''' Edit handlers are removed while the request loads and added back after FileIsDirty is
    ''' cleared, so the opened request starts clean. An item must be selected, because
    ''' SelectedItems(0) throws otherwise. In run context the request runs at once if it opened.
    ''' </summary>
    Private Sub OpenSelectedRequest()
        RemoveHandlersToEdit()
        Dim item As EditorListViewItem = CType(LstFiles.SelectedItems(0), EditorListViewItem)

        Dim res = OpenMiniMacro(item, False)

        RequestOrEventNameLbl.Text = String.Format(My.Resources.CurrentRequest, SelectedRequestName)

        FileIsDirty = False
        AddHandlersToEdit()

        If ContextIsForRun Then
            If res Then Proceed("")
        End If
    End Sub

    ''' <summary>
    ''' Handles the double-click, the context-menu load and the Open button, and does nothing when
    ''' no request is selected. The save prompt appears only in edit context, with the editor panel
    ''' enabled and unsaved changes.
    ''' </summary>
    Private Sub LstFiles_DoubleClick(sender As Object, e As EventArgs) Handles LstFiles.DoubleClick, cmLoadRequest.Click, btnOpen.Click
        If SelectedRequestName = "" Then Exit Sub

        If ContextIsForRun = False Then
            If pnlEditor.Enabled Then
                If FileIsDirty Then
                    Dim reply As MsgBoxResult
                    ' Question (32) plus OkCancel (1) plus AbortRetryIgnore (2) gives 35, the same
                    ' value as Question plus YesNoCancel (3). The box therefore offers Yes, No and
                    ' Cancel, and Cancel opens nothing.
                    reply = QDAPI.Common.MsgBox(String.Format(My.Resources.DoYouSaveTheScript, _MacroName),
                    MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore, My.Resources.SaveScript, MsgBoxResult.Yes)

                    If reply = MsgBoxResult.Yes Then
                        SaveCurrentMacro()
                        OpenSelectedRequest()
                    ElseIf reply = MsgBoxResult.No Then
                        OpenSelectedRequest()
                    End If
                Else
                    OpenSelectedRequest()
                End If
            Else
                OpenSelectedRequest()
            End If
        Else
            OpenSelectedRequest()
        End If
    End Sub

    Private Sub EditEN_ModifiedChanged(sender As Object, e As EventArgs) Handles EditEN.ModifiedChanged
        FileIsDirty = True
    End Sub

    ''' <summary>
    ''' Cancels the edit when the label is Nothing (the edit was cancelled), when no request is
    ''' selected, or when the item tag lacks "#MACRO". Otherwise the trimmed name is set on the item
    ''' and passed to RenameMacro together with the tag.
    ''' </summary>
    Private Sub LstFiles_AfterLabelEdit(sender As Object, e As LabelEditEventArgs) Handles LstFiles.AfterLabelEdit

        Dim SearchStr As String

        If e.Label Is Nothing Then
            e.CancelEdit = True
            Return
        End If

        If SelectedRequestName = "" Then
            e.CancelEdit = True
            Return
        End If

        SearchStr = ""
        If IsNothing(LstFiles.SelectedItems(0).Tag) = False Then
            SearchStr = CType(LstFiles.SelectedItems(0).Tag, String)
            If InStr(SearchStr, "#MACRO") <= 0 Then
                e.CancelEdit = True
                Return
            End If
        Else
            e.CancelEdit = True
            Return
        End If

        Dim newName As String = e.Label.ToString.Trim

        If newName <> LstFiles.SelectedItems(0).Text Then
            LstFiles.SelectedItems(0).Text = newName
            MacroOwner.RenameMacro(SearchStr, newName)
            If IsNothing(_MacroProject) = False Then
                ' InStr returns a 1-based position, which counts as True when non-zero. This
                ' matches when the tag contains the open project's ID, and only then are the
                ' project name and dirty flag updated.
                If InStr(SearchStr, _MacroProject.MacroID) Then
                    _MacroName = newName
                    _MacroProject.AssignMacroName(newName)
                    FileIsDirty = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True at the first item with a tag and non-blank text whose upper-cased tag equals ID
    ''' or whose lower-cased text equals Name. A match therefore needs ID in upper case and Name in
    ''' lower case. Items without a tag or with blank text are skipped.
    ''' </summary>
    Private Function MacroNameOrIDExistsInList(ByVal Name As String, ByVal ID As String) As Boolean
        For Each item As ListViewItem In LstFiles.Items
            If IsNothing(item.Tag) = False Then
                If item.Text.Trim <> "" Then
                    If item.Tag.Toupper = ID Then
                        Return True
                    ElseIf item.Text.ToLower = Name Then
                        Return True
                    End If
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' A temporary MacroProject, typed MINI or EVENTS to match the mode, deletes the request by the
    ''' item's tag ID. The list item is removed and the editor cleared and disabled only if
    ''' DeleteMacro does not throw. If it throws, the list stays as it was.
    ''' </summary>
    Private Sub cmDeleteRequest_Click(sender As Object, e As EventArgs) Handles cmDeleteRequest.Click
        If SelectedRequestName <> "" Then
            Dim txt As String = SelectedRequestName

            If QDAPI.Common.MsgBox(String.Format(My.Resources.RemoveRequest, txt), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, My.Resources.RemoveRequest2, MsgBoxResult.No) = MsgBoxResult.Yes Then
                Dim miniMacroProject As New MacroProject(QDVUserAPI.ProxyVersion.ProxyVersionNumber, QdvTempDirectory)
                Dim ID As String = CType(LstFiles.SelectedItems(0).Tag, String)
                miniMacroProject.MacroOwner = MacroOwner
                If Not IsEventsManagerMode Then
                    miniMacroProject.MacroType = MacroProject.MacroTypeEnum.MINI
                Else
                    miniMacroProject.MacroType = MacroProject.MacroTypeEnum.EVENTS
                End If

                Try
                    miniMacroProject.DeleteMacro(True, ID)
                    LstFiles.SelectedItems(0).Remove()
                    EditEN.Source.Text = ""
                    pnlEditor.Enabled = False
                Catch ex As Exception
                    MsgBox("Cannot delete request!" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
                End Try
            End If
        Else
            MsgBox(My.Resources.MustSelectMiniToDelete, MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Only starts in-place editing; LstFiles_AfterLabelEdit does the rename.
    ''' </summary>
    Private Sub cmRenameRequest_Click(sender As Object, e As EventArgs) Handles cmRenameRequest.Click
        If SelectedRequestName <> "" Then
            LstFiles.SelectedItems(0).BeginEdit()
        Else
            MsgBox(My.Resources.SelectRequestFirst, MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Opens the selected request, which in run context also runs it. LstFiles_SelectedIndexChanged
    ''' enables this button only while a request is selected.
    ''' </summary>
    Private Sub ButtonRunRequest_Click(sender As Object, e As EventArgs) Handles ButtonRunRequest.Click
        OpenSelectedRequest()
    End Sub

    ''' <summary>
    ''' Only sets the flag. The running request stops when ProgressTick next reads it and passes it
    ''' back through exitRequested. Proceed clears the flag before and after each run.
    ''' </summary>
    Private Sub ButtonStopRequest_Click(sender As Object, e As EventArgs) Handles ButtonStopRequest.Click
        requestExecutionAborted = True
    End Sub

    Private Sub LstFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstFiles.SelectedIndexChanged
        If SelectedRequestName <> "" Then
            ButtonRunRequest.Enabled = True
        Else
            ButtonRunRequest.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Inserts the owner's field-access prefix, a dot and the trimmed field name in brackets.
    ''' Nothing happens while the editor is disabled or no field is selected.
    ''' </summary>
    Private Sub LstFields_DoubleClick(sender As Object, e As EventArgs) Handles LstFields.DoubleClick
        If EditEN.Enabled = False Then Exit Sub
        If LstFields.SelectedItems.Count > 0 Then
            Dim item As ListViewItem = LstFields.SelectedItems(0)
            InsertToEditor(MacroOwner.MiniMacroProcessor.FieldAccessPrefix & ".[" & item.Text.Trim & "]", 0)
        End If
    End Sub

    ''' <summary>
    ''' Dots in the variable name become triple underscores, so "a.b" is inserted as
    ''' "GlobalVariables.[a___b]".
    ''' </summary>
    Private Sub LstGlobalVariables_DoubleClick(sender As Object, e As EventArgs) Handles LstGlobalVariables.DoubleClick
        If EditEN.Enabled = False Then Exit Sub
        If LstGlobalVariables.SelectedItems.Count > 0 Then
            Dim item As String = LstGlobalVariables.SelectedItems(0).Text.Trim
            item = item.Replace(".", "___")
            InsertToEditor("GlobalVariables.[" & item & "]", 0)
        End If
    End Sub

    Private Sub lvErrors_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvErrors.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Only checks made by the user (action not Unknown) update the flags. Checks made in code, as
    ''' in CheckMacro, are ignored here.
    ''' </summary>
    Private Sub TreeView2_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeView2.AfterCheck
        If (e.Action <> TreeViewAction.Unknown) Then
            Dim tmpTreeNode As TreeNode = e.Node
            Select Case tmpTreeNode.Tag
                Case "Hat"
                    _AddOverheadMinute = tmpTreeNode.Checked
                Case "Base"
                    _AddDbOfEstimate = tmpTreeNode.Checked
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Typing "ù" clears the scope but leaves LblScope as it was. Delete in trScope_KeyUp clears
    ''' both.
    ''' </summary>
    Private Sub trScope_KeyPress(sender As Object, e As KeyPressEventArgs) Handles trScope.KeyPress
        If e.KeyChar = "ù" Then
            _scope = ""
        End If

    End Sub

    Private Sub trScope_KeyUp(sender As Object, e As KeyEventArgs) Handles trScope.KeyUp
        If e.KeyCode = Keys.Delete Then
            LblScope.Text = ""
            _scope = ""
        End If
    End Sub

    ''' <summary>
    ''' The timer disables itself first, so it fires only once. In events-manager mode it then opens
    ''' or creates the event macro.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False

        If IsEventsManagerMode Then
            OpenOrCreateEventMacro()
        End If
    End Sub

End Class
