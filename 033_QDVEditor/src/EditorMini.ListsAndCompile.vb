' Fills the mini-macro editor's verb and event lists from localized resources, inserts code
' skeletons into the editor when list items are double-clicked, and compiles the edited macro.
' LoadVerbs appends a DescrFunction marker to each verb's display text, and lstVerbs_DoubleClick
' later searches for that marker to choose the argument skeleton and how far InsertToEditor moves
' the caret back. The class wrapper held in tsClassDeclaration and tsClassEnd feeds both the
' partial parser (UpdatePartialParser) and the compiled module (CompileOnly), with the edited body
' placed between them. LstEvents_LastSelectedIndex links event selection changes, so edits to the
' previous event are applied before the next one is loaded.
Imports QDV_Editor.CodeAnalysis
Imports QDVUserAPI
Imports Ixdaza.Macro
Imports Veldevik.Editor.TextSource
Imports Veldevik.Syntax
Imports Veldevik.Syntax.Parsers.Roslyn
Imports System.IO
Imports Ixdaza.EditorConnector

Partial Public Class EditorMini
    Inherits System.Windows.Forms.Form

    'DECLARATIONS des object CodeAnalysis instance de QDV_Code

    'macro being edited

    Private Sub LoadVerbs()

        'Tri des fonctions et ajout du texte dans les rubriques -------------------------------
        Dim ObjVerbs As New Collections.Generic.List(Of String)
        ' Only FR, ES and DE get their own culture. Any other uiLang falls back to EN. The two
        ' True arguments let the manager load the set if needed and fall back to parent cultures.
        Dim rs As Object = Nothing 'il y a deux type de resourceSet, le Dictionary pour EN et ResourceSet pour les autres
        If (uiLang = "FR") OrElse (uiLang = "ES") OrElse (uiLang = "DE") Then
            rs = My.Resources.ResourceManager.GetResourceSet(New Globalization.CultureInfo(uiLang), True, True)
        Else
            rs = My.Resources.ResourceManager.GetResourceSet(New Globalization.CultureInfo("EN"), True, True)
        End If
        ' The allowed list holds full resource keys such as "Mini_Verb_pRUNMACRO", which is why
        ' the whole key is tested below and not the part after the prefix.
        Dim VerbList As IList(Of String) = (MacroOwner).GetAllowedMiniMacroVerbs(IsEventsManagerMode)
        For Each resource As DictionaryEntry In rs
            ' The 10-character prefix test keeps only verb entries. Other resources in the same
            ' set are skipped.
            If Microsoft.VisualBasic.Left(CStr(resource.Key), 10) = "Mini_Verb_" Then
                If VerbList.Contains(CStr(resource.Key)) Then
                    ' Each suffix appended below is a marker that lstVerbs_DoubleClick finds with
                    ' Contains. Several verbs share DescrFunction11, so they get the same empty
                    ' "()" skeleton. Markers with no branch there insert the item text unchanged.
                    Select Case resource.Key
                        Case "Mini_Verb_pADDTOANOMALY"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction4)
                        Case "Mini_Verb_pRUNMACRO"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction5)
                        Case "Mini_Verb_pRUNREQUEST"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction6)
                        Case "Mini_Verb_pSHOWMESSAGE"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction7)
                        Case "Mini_Verb_pCANCELOPERATION"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pSETMACROBUTTON"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction8)
                        Case "Mini_Verb_pRUNMACROEXCEL"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction9)
                        Case "Mini_Verb_pCOMPUTEALL"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction10)
                        Case "Mini_Verb_pCOMPUTECOSTSONLY"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pEXITREQUEST"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pREPAINTCURRENTVIEW"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pCHECKANDREPAINTALL"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pGETERRORMESSAGE"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pGETERRORNUMBER"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pFORCESELLINGPRICES"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction12)
                        Case "Mini_Verb_pCHANGECALCULATIONMODE"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction13)
                        Case "Mini_Verb_pCLEARROWVALUES"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pMOVETOCOLUMN"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction14)
                        Case "Mini_Verb_pSETVALUETOWBSCOLUMN"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction15)
                        Case "Mini_Verb_pSETVALUETOMINUTECOLUMN"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction16)
                        Case "Mini_Verb_pDELETEARTICLE"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pMAKEGROUPSSETS"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction17)
                        Case "Mini_Verb_pREMOVEROWSWITHNOSELLINGPRICE"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pSETWBSCOLUMNCOPYTOQUANTITY"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction18)
                        Case "Mini_Verb_pSETWBSCOLUMNVISIBLEMODE"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction19)
                        Case "Mini_Verb_pSETMINUTECOLUMNVISIBLEMODE"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction19)
                        Case "Mini_Verb_pSETMINUTECOLUMNFORMULA"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction21)
                        Case "Mini_Verb_pREMOVEALLLINKSTODBOFESTIMATE"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction22)
                        Case "Mini_Verb_pCOPYWBSCOLUMNVALUES"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction20)
                        Case "Mini_Verb_pREMOVETOTALMODEEVERYWHERE"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pCHANGETARGETVALUEFLAG"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction23)
                        Case "Mini_Verb_pREMOVEALLWBSLINKS"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction24)
                        Case "Mini_Verb_pREFRESHALL"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction11)
                        Case "Mini_Verb_pACTIVATETAB"
                            ObjVerbs.Add(resource.Value.ToString & My.Resources.DescrFunction25)
                        Case Else
                            ObjVerbs.Add(resource.Value.ToString)
                    End Select
                End If
            End If
        Next

        ' The list keeps the enumeration order of the resource set. Nothing here sorts it.
        Me.LstVerbs.DataSource = ObjVerbs

    End Sub

    ''' <summary> Initialise the global variables named list if it's null. </summary>
    Private Sub LoadGlobalVariables()
        ' The variables are fetched from MacroOwner once. Later calls keep the first list, even if
        ' the owner's variables change afterwards.
        If IsNothing(Me.GlobalVariables) Then
            Me.GlobalVariables = MacroOwner.GetGlobalVariablesList()
        End If
    End Sub

    'charger les evenements ----------------------------------------------
    Private Sub LoadEvents()
        Dim rs As Object = Nothing 'il y a deux type de resourceSet, le Dictionary pour EN et ResourceSet pour les autres
        Dim resource As DictionaryEntry
        If (uiLang = "FR") OrElse (uiLang = "ES") OrElse (uiLang = "DE") Then
            rs = My.Resources.ResourceManager.GetResourceSet(New Globalization.CultureInfo(uiLang), True, True)
        Else
            rs = My.Resources.ResourceManager.GetResourceSet(New Globalization.CultureInfo("EN"), True, True)
        End If

        ' The items are cleared first, so reloading does not duplicate events.
        Me.LstEvents.Items.Clear()
        Dim EventsList As IList(Of String) = (MacroOwner).GetAllowedEvents()
        For Each resource In rs
            If Microsoft.VisualBasic.Left(CStr(resource.Key), 6) = "event_" Then
                If EventsList.Contains(CStr(resource.Key)) Then
                    Dim EventToAdd As String = resource.Key.ToString
                    ' The 6-character prefix is stripped, so a key "event_Abc" gives the name
                    ' "Abc", while the localized resource value becomes the displayed text.
                    EventToAdd = EventToAdd.Substring("event_".Length)
                    Dim ItmToAdd As New EventListItem(resource.Value.ToString, EventToAdd)
                    Me.LstEvents.Items.Add(ItmToAdd)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' InsertAfter is zero or negative. For a negative value the loop runs from InsertAfter up to
    ''' 0, which is |InsertAfter|+1 moves. The extra move steps back over the trailing space that
    ''' every caller appends. A positive value runs no iterations.
    ''' </summary>
    Private Sub InsertToEditor(ByVal txt As String, Optional ByVal InsertAfter As Integer = 0)
        edit.Insert(txt, False)
        If Not InsertAfter = 0 Then
            For I As Integer = InsertAfter To 0
                edit.MoveCharLeft()   'on revenie un caractere en arriere pour etre juste a l'interieur des parenthese
            Next
        End If
        ' Focus is returned to the editor so typing can continue right after a double click in a
        ' list.
        edit.Focus()
    End Sub

    Private Sub lstMacros_DoubleClick(sender As Object, e As System.EventArgs) Handles LstMacros.DoubleClick
        'insertion du nom de la macro-------------------
        'If the enabled property is false, then it means the editor is not avaible to edition.
        If Me.EditEN.Enabled Then
            Dim DescToIns As String = ""
            If Me.LstMacros.SelectedItems.Count > 0 Then
                DescToIns = Me.LstMacros.SelectedItems(0).Text
                Dim Bk As Integer = 0
                ' The name is inserted in double quotes with a trailing space. Bk is 0, so the
                ' caret stays after the space.
                InsertToEditor(Chr(34) & DescToIns & Chr(34) & " ", Bk)
            End If
        End If
    End Sub
    Private Sub lstConditions_DoubleClick(sender As Object, e As System.EventArgs) Handles lstConditions.DoubleClick
        'If the enabled property is false, then it means the editor is not avaible to edition.
        If Me.EditEN.Enabled AndAlso CType(sender, ListBox).SelectedItem IsNot Nothing Then
            Dim DescToIns As String = CType(sender, ListBox).SelectedItem.ToString
            Dim Bk As Integer = 0
            ' The markers are tested in order and the first match wins. Left(...InStr("(")) keeps
            ' the text up to and including the first "(". If there is no "(", InStr gives 0 and
            ' only the closing part is inserted.
            If (DescToIns.Contains(My.Resources.DescrFunction1)) Then
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & ")"
                ' Bk -1 gives 2 moves, past the space and ")", leaving the caret inside the empty
                ' parentheses.
                Bk = -1
            ElseIf (DescToIns.Contains(My.Resources.DescrFunction2)) Then
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & ",,)"
                ' ",,)" plus a space with Bk -3 gives 4 moves (space, ")", ",", ","), leaving the
                ' caret in the first of three argument slots.
                Bk = -3
            ElseIf (DescToIns.Contains(My.Resources.DescrFunction3)) Then
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & ",)"
                ' Bk -2 gives 3 moves (space, ")", ","), leaving the caret in the first of two
                ' argument slots.
                Bk = -2
            Else
                Bk = 0
            End If
            InsertToEditor(DescToIns & " ", Bk)
        End If
    End Sub
    Private Sub lstVerbs_DoubleClick(sender As Object, e As System.EventArgs) Handles LstVerbs.DoubleClick
        'If the enabled property is false, then it means the editor is not avaible to edition.
        If Me.EditEN.Enabled AndAlso CType(sender, ListBox).SelectedItem IsNot Nothing Then
            Dim DescToIns As String = CType(sender, ListBox).SelectedItem.ToString
            Dim Bk As Integer = 0
            If (DescToIns.Contains(My.Resources.DescrFunction4)) Then
                ' The text after "(" is "" followed by ") ". Bk -2 gives 3 moves (space, ")",
                ' quote), leaving the caret between the two quotes so the string argument can be
                ' typed.
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & Chr(34) & Chr(34) & ")"
                Bk = -2
            ElseIf (DescToIns.Contains(My.Resources.DescrFunction5)) Then
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & Chr(34) & Chr(34) & ")"
                Bk = -2
            ElseIf (DescToIns.Contains(My.Resources.DescrFunction6)) Then
                ' The text after "(" is "", 1, 0, 0) plus a space, which is 13 characters. Bk -11
                ' gives 12 moves and stops between the two quotes, ahead of the three numeric
                ' defaults.
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & Chr(34) & Chr(34) & ", 1, 0, 0)"
                Bk = -11
            ElseIf (DescToIns.Contains(My.Resources.DescrFunction7)) Then
                ' The text after "(" is "", 0) plus a space. Bk -5 gives 6 moves (space, ")", "0",
                ' space, ",", quote), leaving the caret inside the quotes.
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & Chr(34) & Chr(34) & ", 0)"
                Bk = -5

            ElseIf (DescToIns.Contains(My.Resources.DescrFunction8)) Then
                ' Counting back from the trailing space, Bk -13 gives 14 moves and lands between
                ' the quotes of the first of the three empty strings. The two leading 1 arguments
                ' stay filled in.
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & "1, 1, " & Chr(34) & Chr(34) & ", " & Chr(34) & Chr(34) & ", " & Chr(34) & Chr(34) & ", 0)"
                Bk = -13
            ElseIf (DescToIns.Contains(My.Resources.DescrFunction9)) Then
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & Chr(34) & Chr(34) & ", 0)"
                Bk = -5

            ElseIf (DescToIns.Contains(My.Resources.DescrFunction10)) Then
                ' The text after "(" is "0, 0) " with a space. Bk -5 gives 6 moves and places the
                ' caret before the first 0, so that default can be overwritten.
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & "0, 0)"
                Bk = -5
            ElseIf (DescToIns.Contains(My.Resources.DescrFunction11)) Then
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & ")"
                Bk = -1
            ElseIf (DescToIns.Contains(My.Resources.DescrFunction12)) Then
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & ")"
                Bk = -1
            ElseIf (DescToIns.Contains(My.Resources.DescrFunction13)) Then
                ' The text after "(" is ", 0) " with a space. Bk -4 gives 5 moves and leaves the
                ' caret before the comma, in the empty first argument.
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & ", 0)"
                Bk = -4
            ElseIf (DescToIns.Contains(My.Resources.DescrFunction14)) Then
                DescToIns = Strings.Left(DescToIns, InStr(DescToIns, "(")) & Chr(34) & Chr(34) & ")"
                Bk = -2
            Else
                Bk = 0
            End If
            InsertToEditor(DescToIns & " ", Bk)
        End If
    End Sub

    ''' <summary>
    ''' Owner-drawn painting shows an event in bold when its MacroData reports IsDefined, so events
    ''' that already have code stand out.
    ''' </summary>
    Private Sub LstEvents_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles LstEvents.DrawItem
        Try
            e.DrawBackground()
            Dim fontToUse As Font = e.Font
            ' TryCast leaves macroItem as Nothing for items that are not EventListItem, and those
            ' are drawn in the regular font.
            Dim macroItem As EventListItem = TryCast(LstEvents.Items(e.Index), EventListItem)
            If macroItem IsNot Nothing AndAlso macroItem.MacroData IsNot Nothing AndAlso macroItem.MacroData.IsDefined Then
                fontToUse = New Font(e.Font, FontStyle.Bold)
            End If
            Using br As New SolidBrush(e.ForeColor)
                e.Graphics.DrawString(LstEvents.Items(e.Index).ToString(), fontToUse, br, e.Bounds)
            End Using
            ' Only a bold font created here is disposed. The e.Font supplied by the event belongs
            ' to the caller.
            If fontToUse IsNot e.Font Then fontToUse.Dispose()
            e.DrawFocusRectangle()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LstEvents_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstEvents.SelectedIndexChanged
        Try
            ' The pending edit is written back to the previously selected event before the newly
            ' selected one is loaded. Reversing these two calls would load the new event over
            ' unsaved text.
            ApplyChangeInEventMacro(LstEvents_LastSelectedIndex)
            SelectEventInList(LstEvents.SelectedIndex)
        Finally
            ' Finally records the new index even if applying or loading throws, so the next change
            ' refers to the right previous event.
            LstEvents_LastSelectedIndex = LstEvents.SelectedIndex
        End Try
    End Sub

    ''' <summary>
    ''' The partial parser sees only the class wrapper: the declaration lines followed by the
    ''' closing lines, with no method body. The body itself is parsed by methodParser.
    ''' </summary>
    Private Sub UpdatePartialParser()
        ' The strings are cleared first, so repeated calls replace the wrapper and do not append a
        ' second copy.
        Me.partialParser.Strings.Clear()
        With tsClassDeclaration
            Dim i As Integer = 0
            While i < .Lines.Count
                Me.partialParser.Strings.Add(.Lines(i))
                i += 1
            End While
        End With
        With tsClassEnd
            Dim i As Integer = 0
            While i < .Lines.Count
                Me.partialParser.Strings.Add(.Lines(i))
                i += 1
            End While
        End With
        Me.partialParser.ReparseText()
    End Sub

    Private Sub UpdateSource()
        ' The editor shows only the method body, while completion for wrapper members comes from
        ' the partial parser's syntax tree, which is registered in the repository.
        edit.Source = tsMethodBody
        edit.Parser = methodParser
        methodParser.CompletionRepository.UnregisterSyntaxTree(partialParser.SyntaxTree)
        Try
            'the activation procedure in method parser can be invoked from an event
            'handler that intercepts completion repository's StartUpdate() call
            'which occurs in UpdatePartialParser().
            'Therefore, call UpdatePartialParser() only after UnregisterSyntaxTree().
            UpdatePartialParser()
        Finally
            ' Finally re-registers the tree even if reparsing throws, so completion does not lose
            ' the wrapper symbols.
            methodParser.CompletionRepository.RegisterSyntaxTree(partialParser.SyntaxTree)
        End Try
    End Sub

    ''' <remarks> This sub is required when a HandleCreated event is called because a call is also done before the creation of the Macro edit form. </remarks>
    Private Sub ClosingWindow(ByRef Canceled As Boolean)
        ' When the editor panel is disabled there is no edit session, so nothing is asked and the
        ' handlers are not removed.
        If pnlEditor.Enabled Then
            If Me.FileIsDirty Then
                ' OkCancel (1) plus AbortRetryIgnore (2) adds up to 3, the Yes/No/Cancel button
                ' set, combined with the question icon.
                Dim RespWnd As MsgBoxResult = QDAPI.Common.MsgBox(String.Format(My.Resources.DoYouSaveTheScript, _MacroName), MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, My.Resources.SaveScript, MsgBoxResult.Yes)
                If RespWnd = MsgBoxResult.Yes Then 'sauvegarder
                    SaveCurrentMacro()
                ElseIf RespWnd = MsgBoxResult.No Then
                    'nous allons quitter sans changer le macro existant
                Else
                    'annuler le Closing
                    Canceled = True
                    ' Exit Sub skips RemoveHandlersToEdit, so a cancelled close keeps the editor
                    ' wired up.
                    Exit Sub
                End If
            End If
            RemoveHandlersToEdit()
        End If
    End Sub

    ''' <summary> Handles the FormClosing event of the EditorMini control. </summary>
    ''' <remarks> When the mini-macro editor form is shown in Events Manager Mode, it will not be closed when we click on the Close button. Instead, all events handlers will be unregistered. </remarks>
    Private Sub Editor_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user-initiated close prompts about unsaved changes. Other close reasons go
        ' straight to saving the layout.
        If e.CloseReason = CloseReason.UserClosing Then
            Dim Canceled As Boolean = False
            ClosingWindow(Canceled)
            If Canceled Then
                e.Cancel = True
            End If
        End If
        ' The layout is saved only when the form will really close, so a cancelled close does not
        ' save it.
        If Not e.Cancel Then
            SaveLayoutSettings()
        End If
    End Sub

    ''' <summary> Builds the macro found in edit view. </summary>
    ''' <returns> True if macro compiled without error. </returns>
    Private Function CompileOnly() As Boolean
        ' Errors from the previous build are cleared before a new one starts.
        lvErrors.Items.Clear()
        'Garder le DAL module dans un "StringBuilder"
        Dim DALModule As New System.Text.StringBuilder
        DALModule.Append(Me.tsClassDeclaration.Text)
        DALModule.AppendLine()

        'Ajoutons au "StringBuilder", les fonctions de "reset"
        Dim DALEndModule As New System.Text.StringBuilder
        DALEndModule.Append(Me.tsClassEnd.Text)
        DALEndModule.AppendLine()

        'Ajoutons au "StringBuilder", le code VB de la "MiniMacro"
        Dim myMacro As New System.Text.StringBuilder
        myMacro.Append(GetEditedMacroCodeEng)
        myMacro.AppendLine()

        ' All three builders are passed in before the conversion below, so the converted body is
        ' taken from myMacro after this call.
        MacroOwner.SpeedUpMiniMacroCode(myMacro, DALModule, DALEndModule)
        Dim newCode As String = ""
        'Traduire du pseudo code au code VS
        newCode = myMacro.ToString
        newCode = MacroOwner.MiniMacroProcessor.ConvertMiniMacroCodeToVB(newCode, FieldList, GlobalVariables)
        ' The converter signals failure with the literal "CANCEL". The method returns before
        ' btnProceed is disabled or any file is touched.
        If newCode = "CANCEL" Then 'une erreur s'est produite
            Return False
        Else

            ' The final module is the declaration, then the converted body, then the closing code.
            DALModule.Append(newCode)
            DALModule.AppendLine()
            DALModule.Append(DALEndModule.ToString)   'on doit écrire le "reset" après la macro puisque dans la macro il y a des "ON ERROR RESUME NEXT".
            btnProceed.Enabled = False
            progTick.Visible = True
            If ContextIsForRun Then
                ProgressBar1.Visible = True
            End If

            Dim FieldUpdated() As String = Nothing
            'Compiler la macro
            Dim BinSaveFile As String = _MacroProject.MacroPath & _MacroID & ".dll"
            ' An old binary is deleted first, so an existing file after compiling can only come
            ' from this build. If the file cannot be deleted, the build is abandoned and
            ' btnProceed is re-enabled.
            If File.Exists(BinSaveFile) Then
                Try
                    File.Delete(BinSaveFile)
                Catch ex As Exception
                    Call QDAPI.Common.MsgBox(String.Format(My.Resources.CannotDeleteFile, BinSaveFile), MsgBoxStyle.Critical)
                    btnProceed.Enabled = True
                    Return False
                End Try
            End If

            Dim ErrorList As CodeDom.Compiler.CompilerErrorCollection = Nothing

            'Compile the macro.
            MacroOwner.CompileAndRunMiniMacro(_MacroName, _scope, DALModule.ToString(), _MacroID, FieldUpdated, _AddDbOfEstimate, _AddOverheadMinute, BinSaveFile, Me.IsEventsManagerMode, "", ErrorList, False)
            ' Success needs both an empty error list and the binary on disk. With no errors but no
            ' file, the code falls through to the final Return False.
            If ErrorList.Count = 0 Then
                If File.Exists(BinSaveFile) Then
                    btnProceed.Enabled = True
                    Return True
                End If
            Else

                Dim parsedEventsMacros As IDictionary(Of String, EventMacro) = Nothing
                ' In events manager mode the converted code holds one method per event. It is
                ' parsed so FillBuildError can relate an error to its event.
                If Me.IsEventsManagerMode Then
                    'We are working with a whole file that hold all events in multiple methods
                    parsedEventsMacros = EventMacro.ParseUnifiedEventsMacro(newCode)
                End If

                'Count the number of line breaks ('\n') before the macro edit zone
                Dim nbremacros As Integer = 0
                Dim StrLinReadOnly As String = DALModule.ToString.ToLower
                ' The marker is searched case-insensitively. If it is missing, nbremacros stays 0
                ' and only the fixed offset below applies.
                Dim FirstPos As Integer = InStr(StrLinReadOnly, "'Custom lines start here".ToLower)
                If FirstPos > 0 Then
                    ' The loop counts line feeds from position 1 through the marker's position.
                    ' For example, 12 line feeds before the marker give nbremacros 12.
                    For BNB As Integer = 1 To FirstPos
                        If Mid(StrLinReadOnly, BNB, 1) = Chr(10) Then
                            nbremacros = nbremacros + 1
                        End If
                    Next
                End If
                For Each currentError As CodeDom.Compiler.CompilerError In ErrorList
                    Dim txtErr As String = currentError.ErrorText
                    Dim numErr As Integer = currentError.Line
                    ' The offset passed on is the counted line feeds plus 4. Continuing the
                    ' example, 12 gives 16.
                    Dim nbrereplace As Integer = nbremacros + 4

                    If numErr < 1 Then
                        numErr = 1
                    End If
                    ' The message shown keeps the compiler's line number, while the offset is
                    ' passed separately to FillBuildError.
                    FillBuildError(numErr, nbrereplace, txtErr & " (" & My.Resources.SeeLine & " " & numErr.ToString & ")", currentError, parsedEventsMacros)
                Next

                'delete the binary file after creation to release the lock
                If IO.File.Exists(BinSaveFile) Then
                    Try
                        File.Delete(BinSaveFile)
                    Catch ex As Exception
                        Call QDAPI.Common.MsgBox(String.Format(My.Resources.CannotDeleteFile, BinSaveFile), MsgBoxStyle.Critical)
                        btnProceed.Enabled = True
                        Return False
                    End Try
                End If
            End If

        End If
        ' This point is reached after reported errors, or after a clean compile that left no
        ' binary. btnProceed is re-enabled and the build counts as failed.
        btnProceed.Enabled = True
        Return False

    End Function

    ''' <summary>
    ''' The counts are read from MacroOwner after a run. No message is shown when both are zero.
    ''' </summary>
    Private Sub ShowCellsWritten()
        Dim CellUpdatedCount As Integer = MacroOwner.ChangedFieldsCount
        Dim GLVUpdatedCount As Integer = MacroOwner.ChangedGlobalVariablesCount

        If CellUpdatedCount > 0 AndAlso GLVUpdatedCount > 0 Then
            QDAPI.Common.MsgBox(String.Format(My.Resources.CellsAndGLVWritten, CellUpdatedCount.ToString, GLVUpdatedCount.ToString), MsgBoxStyle.Information)
        ElseIf CellUpdatedCount > 0 Then
            QDAPI.Common.MsgBox(String.Format(My.Resources.CellsWritten, CellUpdatedCount.ToString), MsgBoxStyle.Information)
        ElseIf GLVUpdatedCount > 0 Then
            QDAPI.Common.MsgBox(String.Format(My.Resources.GLVWritten, GLVUpdatedCount.ToString), MsgBoxStyle.Information)
        End If

        ' Anomalies are copied from the owner only outside events manager mode.
        If Not Me.IsEventsManagerMode Then
            'Log Anomalies
            Me.Anomalies = MacroOwner.Anomalies
        End If

    End Sub

End Class
