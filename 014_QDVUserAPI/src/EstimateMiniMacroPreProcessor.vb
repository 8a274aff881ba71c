Imports QDAPI.UserApi
Imports Ixdaza.CommonApi


''' <summary>
''' Preprocessor for estimate mini macros whose field references use the "Minutes" prefix. It
''' turns helper functions, verbs, field references and global-variable references into VB
''' calls.
''' </summary>
Friend Class EstimateMiniMacroPreprocessor
    Inherits MiniMacroPreprocessor


    Public Overrides ReadOnly Property FieldAccessPrefix As String
        Get
            ' The scans in ConvertMiniMacroCodeToVB search for the literal "minutes." rather
            ' than this property, so the two must change together.
            Return "Minutes"
        End Get
    End Property
    ''' <summary>
    ''' Returns the converted VB code, or the string "CANCEL" in two situations: a verb
    ''' conversion cancels, or a reference names an unknown or read-only field or global
    ''' variable. In the second case the user is warned by a message box first. Keys of fields
    ''' and globalVariables are matched case-insensitively, and the key supplies the casing
    ''' written to the output.
    ''' </summary>
    Public Overrides Function ConvertMiniMacroCodeToVB(ByVal code As String, ByVal fields As Dictionary(Of String, FieldAssociatedType), ByVal globalVariables As Dictionary(Of String, GlobalVariableInfo)) As String
        Dim sReturnValue As String

        Dim sEditBoxCode As String = code

        ' Comments are replaced before any rewrite and restored by RestoreComments at the end,
        ' on the success path only.
        sEditBoxCode = ReplaceComments(sEditBoxCode)

        ' Store the code strings and remove them from the code :
        Dim storedStrings As Dictionary(Of String, String) = StoreStringsOutsideCode(sEditBoxCode)
        '
        ' Replace Manip code to vb code :
        '

        '
        ' Field and functions :
        '
        '$cmacro The function $U=Trim(string)$/U returns the given string without the leading or trailing spaces.
        '$cmacro Example If Len(Trim(Minutes.[Description]))=0
        '$cmacro End If
        sEditBoxCode = ReplaceFunction(sEditBoxCode, "RemoveSpaces(", "Microsoft.VisualBasic.Trim(", False)
        '$cmacro The function $U=UpperCase(String)$/U returns the given String converted to upper case.
        '$cmacro Example Label.Caption=UpperCase(Minutes.[Description])
        sEditBoxCode = ReplaceFunction(sEditBoxCode, "UpperCase(", "Microsoft.VisualBasic.Ucase(", False)
        '$cmacro The function $U=LowerCase(String)$/U returns the given String converted to lower case.
        '$cmacro Example Label.Caption=LowerCase(Minutes.[Description])
        sEditBoxCode = ReplaceFunction(sEditBoxCode, "LowerCase(", "Microsoft.VisualBasic.Lcase(", False)
        '$cmacro The function $U=Length(String)$/U returns the number of characters in the given String.
        '$cmacro Example If Length(Minutes.[Description])>255
        '$cmacro End If
        sEditBoxCode = ReplaceFunction(sEditBoxCode, "Length(", "Microsoft.VisualBasic.Len(", False)
        '$cmacro The function $U=Substring(String, Pos, Length)$/U returns the specified number of characters from a given String, starting at the given position.
        '$cmacro The first character in the string is at position 1. If the Length parameter equals to 0, the function returns the rest of the string, starting at the given Pos position.
        '$cmacro Example Set Minutes.[Description]=Substring(Minutes.[Description], 4, 0)
        sEditBoxCode = ReplaceFunction(sEditBoxCode, "SubString(", "Microsoft.VisualBasic.Mid(", False)
        '$cmacro The function $U=Position(SubString, String)$/U returns the position of the first character of the given SubString when searched in the given String.
        '$cmacro Example posB=Position("B", "AB")
        sEditBoxCode = ReplaceFunction(sEditBoxCode, "Position(", "Microsoft.VisualBasic.Instr(", False)
        '$cmacro The function $U=Convert_to_Date(Str)$/U returns the date from a string of type "dd/mm/yyyy".
        '$cmacro The string must follow that format. The function can't convert a string of type "today", "tomorrow", "+2"...
        '$cmacro Example In this example, the DateValue variable contains a date from the string "dd/mm/yyyy".
        '$cmacro	If IsDate(DateString)=True Then
        '$cmacro  	Dim DateValue As Date
        '$cmacro  	DateValue=Convert_to_Date(DateString)
        '$cmacro	End If
        sEditBoxCode = ReplaceFunction(sEditBoxCode, "Convert_to_Date(", "CDate(", False)

        '-----------------------------------------------------------------------------------------------


        '$cmacro The word "$UOr$/U" then is replaced by "$UOrElse$/U" when the macro calculation is launched. The syntax with $U OrElse $/U is running mush faster than "$UOr$/U".
        '$cmacro Example: If ( a = 2 $UOr$/U b = 3 ) Then
        '$cmacro ...			
        '$cmacro EndIf
        sEditBoxCode = ReplaceFunction(sEditBoxCode, " Or ", " OrElse ", True)
        '-----------------
        '$cmacro The word "$UAnd$/U" then is replaced by "$UAndAlso$/U" when the macro calculation is launched. The syntax with $U AndAlso $/U is running mush faster than "$UAnd$/U".
        '$cmacro Example: If ( a = 2 $UAnd$/U b = 3 ) Then
        '$cmacro ...			
        '$cmacro EndIf
        sEditBoxCode = ReplaceFunction(sEditBoxCode, " And ", " AndAlso ", True)
        '-----------------


        '-----------------------------------------------------------------------------------------------

        Dim nUseLater As Integer = 0

        ' Replace minutes notations :
        '		It's easier to find the substring "minutes." in the code after giving it the minuscules:
        Dim sEditBoxCodeMinuscule As String = sEditBoxCode.ToLower()

        Dim bIsInsideString As Boolean
        ' The scan runs over the lowercase copy, which keeps its original positions
        ' throughout. Offsets into sEditBoxCode are corrected with nUseLater.
        For j As Integer = 1 To Len(sEditBoxCodeMinuscule)
            Dim bIsSubStringMinutes As Boolean = False
            ' 8 is the length of "minutes.", so j + 8 below is the first character after it.
            If Mid(sEditBoxCodeMinuscule, j, 8) = "minutes." Then
                bIsSubStringMinutes = True
            End If
            If bIsSubStringMinutes = True Then
                ' Checking whether "minutes." is inside a string is important, as we could have a string containing "minutes." in a mini macro code.
                '	Checking the following characters is also important, before treating the substring "minutes." on the rest of the code, as it could just be a variable name. 
                bIsInsideString = False
                ' bIsInsideString ends True only if the character after "minutes." is a letter
                ' or digit and the one before is the start of the code, a line break, a space,
                ' a tab or "(". A bracketed reference such as "minutes.[qty]" fails the first
                ' test and is left for the second pass.
                If (j < Len(sEditBoxCodeMinuscule)) Then
                    Dim sCharXj As String = Mid(sEditBoxCodeMinuscule, j + 8, 1)
                    If (sCharXj >= "0" AndAlso sCharXj <= "9") OrElse (sCharXj >= "A" AndAlso sCharXj <= "Z") OrElse (sCharXj >= "a" AndAlso sCharXj <= "z") Then
                        bIsInsideString = True
                    End If
                End If
                If bIsInsideString = True Then
                    If (j > 1) Then
                        Dim CharBeforeSubstring As String = Mid(sEditBoxCodeMinuscule, j - 1, 1)
                        If CharBeforeSubstring = vbLf OrElse CharBeforeSubstring = vbCr OrElse CharBeforeSubstring = " " OrElse CharBeforeSubstring = vbTab OrElse CharBeforeSubstring = "(" Then
                            bIsInsideString = True
                        Else
                            bIsInsideString = False
                        End If
                    Else
                        bIsInsideString = True
                    End If
                    If bIsInsideString = True Then
                        ' We are now sure the substring "minutes." represents notations like minutes.["description"]. We can then copy the field name in the minutes, with its case in field list, into the strField variable.
                        Dim strField As String = ""
                        For i As Integer = j + 8 To Len(sEditBoxCodeMinuscule) + 1
                            ' A space is appended so that a name running to the very end of
                            ' the code still meets a terminator.
                            Select Case Mid(sEditBoxCodeMinuscule + " ", i, 1)
                                Case ")", ".", " ", vbTab, "=", ">", "<", "+", "-", "/", "*"
                                    ' End of field found. strField is now definitively assigned.
                                    strField = Mid(sEditBoxCodeMinuscule, j + 8, i - (j + 8))

                                    For Each field In fields
                                        If field.Key.ToLower = strField Then
                                            ' Each rewrite turns "minutes." plus a name into
                                            ' "Minutes.[" plus the key plus "]". Because the key
                                            ' matched the name case-insensitively, the new text
                                            ' is the old text plus two brackets. The lowercase
                                            ' copy is not updated, so later positions in
                                            ' sEditBoxCode lie 2 characters further on per
                                            ' rewrite. Example: in "minutes.qty+minutes.qty" the
                                            ' second reference starts at 13 in the copy but at
                                            ' 15 in the code after the first rewrite.
                                            sEditBoxCode = Left(sEditBoxCode, j - 1 + nUseLater) + "Minutes.[" + field.Key + "]" + Mid(sEditBoxCode + " ", i + nUseLater)
                                            nUseLater += 2
                                            Exit For
                                        End If
                                    Next
                                    ' Only the first terminator is used. If no field matches,
                                    ' the text stays as typed.
                                    Exit For
                            End Select
                        Next
                    End If
                End If
            End If
        Next j

        ' --------- Process some specific methods -> ------------------------
        ' Calculated effects functions:       
        ' -------------------------------

        Dim S2 = AdaptVerb(sEditBoxCode, "Append_Anomaly_List", "AppendToAnomalyList(es, HexID, x, ", ")", My.Resources.Mini_Verb_pADDTOANOMALY.ToLower(), False)
        ' Every verb below follows the same pattern: a "CANCEL" result from AdaptVerb aborts
        ' the conversion, and the method returns "CANCEL" instead of code.
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Set_Macro_Button", "Es.SetMacroButton(", ")", My.Resources.Mini_Verb_pSETMACROBUTTON.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        ' The appended "_ReturnedError, Context" arguments must be names in scope where the
        ' generated code is compiled. The same holds for HexID, x, es and wbs used elsewhere.
        S2 = AdaptVerb(sEditBoxCode, "Run_Macro", "Es.RunQDVMacro(", ", _ReturnedError, Context)", My.Resources.Mini_Verb_pRUNMACRO.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        ' Run_Macro, Run_ExcelMacro and Run_Request share the pRUNMACRO resource text.
        ' Refresh_Current_View and Check_And_Repaint_All likewise share pREPAINTCURRENTVIEW.
        S2 = AdaptVerb(sEditBoxCode, "Run_ExcelMacro", "Es.RunEXCELMacro(", ", _ReturnedError, Context)", My.Resources.Mini_Verb_pRUNMACRO.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Run_Request", "Es.RunQDVRequest(", ", _ReturnedError)", My.Resources.Mini_Verb_pRUNMACRO.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Display_Message", "Es.PostMessageWithIcon(", ")", My.Resources.Mini_Verb_pSHOWMESSAGE.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Activate_Tab", "Es.ActivateTab(", ")", My.Resources.Mini_Verb_pACTIVATETAB.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        ' The emitted "Exit Sub" only compiles if the generated code places the script inside
        ' a Sub. Likewise, "Exit for" from Exit_Request needs an enclosing For loop.
        S2 = AdaptVerb(sEditBoxCode, "Cancel_Operation", "WasCanceled = True : Exit Sub ", "", My.Resources.Mini_Verb_pCANCELOPERATION.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Get_Error_Message", "ReturnGlobalErrorMessage()", "", My.Resources.Mini_Verb_pGETERRORMESSAGE.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Get_Error_Number", "ReturnGlobalErrorNumber()", "", My.Resources.Mini_Verb_pGETERRORNUMBER.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If


        S2 = AdaptVerb(sEditBoxCode, "Compute_All", "Es.ComputeAll(", ")", My.Resources.Mini_Verb_pCOMPUTEALL.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Refresh_Variables_And_Layout", "Es.RefreshAll()", "", My.Resources.Mini_Verb_pREFRESHALL.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Compute_Costs_Only", "Es.ComputeCostsOnly(", ")", My.Resources.Mini_Verb_pCOMPUTECOSTSONLY.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Exit_Request", "_RequestForExit = true : Exit for", "", My.Resources.Mini_Verb_pEXITREQUEST.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Refresh_Current_View", "Es.Repaint_Current_View(", ")", My.Resources.Mini_Verb_pREPAINTCURRENTVIEW.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Check_And_Repaint_All", "Es.Check_And_Repaint(", ")", My.Resources.Mini_Verb_pREPAINTCURRENTVIEW.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Force_Selling_Prices", "Es.ForceSellingPrices(Ctype(", ",QDVAPIFunctions.MustForceWhat))", My.Resources.Mini_Verb_pFORCESELLINGPRICES.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Change_Calculation_Mode", "Es.ChangeCalculationMode(", ")", My.Resources.Mini_Verb_pCHANGECALCULATIONMODE.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Set_Use_Target_Value_Flag", "Es.CurrentWBS.SetUseTargetValue(", ")", My.Resources.Mini_Verb_pCHANGETARGETVALUEFLAG.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If


        S2 = AdaptVerb(sEditBoxCode, "Remove_All_WBS_Links", "Es.CurrentWBS.RemoveAllLinks(", ")", My.Resources.Mini_Verb_pREMOVEALLWBSLINKS.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Is_Progress", "Wbs.IsProgress(", ")", My.Resources.Mini_Lang_pISPROGRESS.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Clear_Row_Values", "Es.ClearRowValues(HexID, x", ")", My.Resources.Mini_Verb_pCLEARROWVALUES.ToLower(), True)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        ' The two leading commas leave the first two parameters of MoveCursorToMinuteRowColumn
        ' omitted, which VB accepts only for Optional parameters.
        S2 = AdaptVerb(sEditBoxCode, "Move_To_Column", "Es.MoveCursorToMinuteRowColumn(,,", ")", My.Resources.Mini_Verb_pMOVETOCOLUMN.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        '$cmacro The method $U Wbs.SetValueToMinuteColumn(ColumnType, Value)$/U is replaced by the Wbs.SetValueToWholeMinuteColumn(ColumnType,Value) method
        S2 = AdaptVerb(sEditBoxCode, "Set_Value_To_Minute_Column", "Wbs.SetValueToWholeMinuteColumn(", ")", My.Resources.Mini_Verb_pSETVALUETOMINUTECOLUMN.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        '$cmacro The method $U Wbs.SetValueToWBSColumn()$/U is replaced by the WBS.SetValueToWholeWBSColumnForMicroLanguage method
        S2 = AdaptVerb(sEditBoxCode, "Set_Value_To_WBS_Column", "Wbs.SetValueToWholeWBSColumnForMicroLanguage(", ")", My.Resources.Mini_Verb_pSETVALUETOWBSCOLUMN.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Set_WBS_Column_Copy_To_Quantity", "Wbs.SetWBSColumnCopyToQuantityFlag(", ")", My.Resources.Mini_Verb_pSETWBSCOLUMNCOPYTOQUANTITY.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Set_WBS_Column_Visible_Mode", "Wbs.SetWBSColumnVisibleModeForMicroLanguage(", ")", My.Resources.Mini_Verb_pSETWBSCOLUMNVISIBLEMODE.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Set_Minute_Column_Visible_Mode", "Wbs.SetMinuteColumnVisibleModeForMicroLanguage(", ")", My.Resources.Mini_Verb_pSETMINUTECOLUMNVISIBLEMODE.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If


        S2 = AdaptVerb(sEditBoxCode, "Remove_All_Links_From_Db_Of_Estimate", "Wbs.RemoveAllLinksToDbOfEstimateForMicroLanguage(", ")", My.Resources.Mini_Verb_pREMOVEALLLINKSTODBOFESTIMATE.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Set_Minute_Column_Formula", "Wbs.SetMinuteColumnFormulaForMicroLanguage(", ")", My.Resources.Mini_Verb_pSETMINUTECOLUMNFORMULA.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Make_Groups_Sets", "Wbs.MakeGroupsSetsFromMicroLanguage(", ")", My.Resources.Mini_Verb_pMAKEGROUPSSETS.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Remove_Rows_With_No_Selling_Price", "Wbs.RemoveAllRowsHavingNoSellingPriceFromMicroLanguage(", ")", My.Resources.Mini_Verb_pREMOVEROWSWITHNOSELLINGPRICE.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Copy_WBS_Column_Values", "Wbs.CopyWholeWBSColumnForMicroLanguage(", ")", My.Resources.Mini_Verb_pCOPYWBSCOLUMNVALUES.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        S2 = AdaptVerb(sEditBoxCode, "Remove_Total_Mode_Everywhere", "Wbs.RemoveTotalModeEverywhere(", ")", My.Resources.Mini_Verb_pREMOVETOTALMODEEVERYWHERE.ToLower(), False)
        If S2 = "CANCEL" Then
            sReturnValue = "CANCEL"
            GoTo done
        End If

        ' --------- Process some specific methods -> ------------------------

        '-------------------------------------------------------------------
        ' @@@@ For veriable name : put "Wbs.variablename" between [].
        '      or Es.Variablename between[]... depending on prefix
        '      this is the default part
        '   

        ' --------------------------------------------------------------------
        ' ---------- Replacing " to internal ` in code

        Dim lIdx, lLen As Integer
        lLen = Len(code)
        Dim bIndexA As Integer = 0
        Dim bIOd As Boolean = False
        For lIdx = 1 To lLen

            If Mid(sEditBoxCode, lIdx, 1) = """" Then
                If bIOd = True Then
                    Mid(sEditBoxCode, lIdx, 1) = "`"
                    bIOd = False
                Else
                    bIOd = True
                End If
            End If
        Next lIdx

        ' --------------------------------------------------------------------

        ' Replace the string stement : "CHN__1" --------------------------------------
        sEditBoxCode = sEditBoxCode.Replace("`", """")

        bIndexA = 0

        ' The search runs on a lowercase copy whose positions match the original. The
        ' replacement ".startswith(" is lowercase, which VB resolves regardless of case. Each
        ' pass removes one occurrence, and the counter stops after 1001.
        While InStr(sEditBoxCode.ToLower(), ".starts_with(", Microsoft.VisualBasic.CompareMethod.Binary) > 0
            sEditBoxCode = Left(sEditBoxCode, InStr(sEditBoxCode.ToLower(), ".starts_with(", CompareMethod.Binary) - 1) + ".startswith(" + Mid(sEditBoxCode, InStr(sEditBoxCode.ToLower(), ".starts_with(", CompareMethod.Binary) + Len(".starts_with("))
            bIndexA += 1
            If bIndexA > 1000 Then
                Exit While
            End If
        End While
        bIndexA = 0
        While InStr(sEditBoxCode.ToLower(), ".ends_with(", CompareMethod.Binary) > 0
            sEditBoxCode = Left(sEditBoxCode, InStr(sEditBoxCode.ToLower(), ".ends_with(", CompareMethod.Binary) - 1) + ".endswith(" + Mid(sEditBoxCode, InStr(sEditBoxCode.ToLower(), ".ends_with(", CompareMethod.Binary) + Len(".ends_with("))
            bIndexA += 1
            If bIndexA > 1000 Then
                Exit While
            End If
        End While


        ' -------- Processing the minutes["Topic1"] notation --------------------------------------------------------------------------------
        '
        Dim sLines() As String
        ' The extra vbLf keeps the last line even without a trailing line break. Lines are
        ' trimmed and rebuilt word by word with single spaces and vbNewLine endings, so
        ' indentation and runs of spaces are not preserved.
        sLines = Split(sEditBoxCode & vbLf, vbLf)
        Dim sWords() As String
        Dim sNew As String = ""
        Dim lIdxA, lIdxB As Integer
        For lIdxA = 0 To UBound(sLines)
            ' Words are split on single spaces, so a reference is recognised only within one
            ' word. A bracketed name containing a space is broken across two words.
            sWords = Split(sLines(lIdxA).Trim + " ", " ")
            ' -- go through each word in current line
            For lIdxB = 0 To UBound(sWords)
                Dim sW As String = Trim(sWords(lIdxB))

                'FOR DB FIELDS NEW SYNTAX MINUTES.FIELD
                Dim bIndex As Integer = InStr(1, sW.ToLower, "minutes.".ToLower, Microsoft.VisualBasic.CompareMethod.Binary)
                '$cmacro Example VolFields.Minutes.Quantity1
                Dim bIndexCtrl As Integer = 0

                ' Handles the "[Name]" form left by the first pass. The first character after
                ' "minutes." that is not a letter, digit or underscore (normally "[") starts
                ' the name. The name runs up to the next dot, parenthesis, comma, arithmetic
                ' or comparison sign, "=", space or tab.
                While bIndex > 0
                    'we know that after is the variable name

                    Dim bIndexB As Integer = bIndex + Len("minutes.")


                    For lIdxTmp As Integer = bIndexB To Len(sW) + 1
                        Dim sTempChar As String = Mid(sW.ToLower + " ", lIdxTmp, 1)
                        Select Case sTempChar
                            Case "a" To "z"
                            Case "0" To "9"
                            Case "_"
                            Case Else
                                Dim sVariableName As String = ""
                                sVariableName = Mid(sW, bIndex + Len("minutes."))
                                Dim bIndexC As Integer = bIndex + Len("minutes.")
                                For lIdxEnd As Integer = bIndexC To Len(sW) + 1
                                    Select Case Mid(sW, lIdxEnd, 1)
                                        Case ".", ")", "+", "-", "/", "*", " ", "(", ",", vbTab, "=", "<", ">"
                                            sVariableName = Mid(sW, bIndex + Len("minutes."), lIdxEnd - (bIndex + Len("minutes.")))
                                            Exit For
                                    End Select
                                Next lIdxEnd

                                ' Check it is a valid ali variable name (field name) and has the proper case in the minutes
                                Dim bIsFound As Boolean = False
                                Dim fmt As FieldFormat = FieldFormat.TypeString
                                Dim bIsReadOnly As Boolean = True
                                For Each kvp In fields
                                    If RemoveCommasAndBrackets(sVariableName).ToLower.Trim = "[" + kvp.Key.ToLower.Trim + "]" Then
                                        sVariableName = kvp.Key.Trim
                                        bIsFound = True
                                        fmt = kvp.Value.FieldType
                                        bIsReadOnly = kvp.Value.IsReadOnly
                                        Exit For
                                    End If
                                Next
                                ' -- check if this variable is in a 'IF' clause
                                Dim bIsIfClause As Boolean = False
                                ' A reference becomes a write target only in two cases: its
                                ' word is the first on the line and begins with the reference,
                                ' or the nearest preceding non-empty word is "Then". Every
                                ' other reference is read. Example: "x=Minutes.[Qty]" typed
                                ' without spaces is read, not written.
                                If lIdxB = 0 And sWords(0).Trim.ToLower.StartsWith("minutes.[".ToLower + sVariableName.ToLower) Then
                                    bIsIfClause = True
                                Else
                                    For i As Integer = lIdxB - 1 To 0 Step -1
                                        Dim st = sWords(i)
                                        st = st.Replace(vbLf, "")
                                        st = st.Replace(vbCr, "")
                                        st = st.Trim()
                                        If st = "" Then
                                        Else
                                            If st.ToLower = "then" Then
                                                bIsIfClause = True : Exit For
                                            Else
                                                Exit For
                                            End If
                                        End If
                                    Next i
                                End If

                                ' A failed lookup shows the name to the user and cancels the
                                ' whole conversion, not just this word.
                                If bIsFound = False Then ' -- dices
                                    QDAPI.Common.MsgBox(String.Format(My.Resources.InvalidField, sVariableName), MsgBoxStyle.Exclamation, My.Resources.FieldDoesNotExist)
                                    sReturnValue = "CANCEL"
                                    GoTo done
                                End If

                                ' References that are read become GetMinuteFieldValue calls.
                                ' String and non-validated-string fields get ".tostring"
                                ' unless the word contains ".contains(", ".startswith(" or ".endswith(".
                                If bIsIfClause = False Then
                                    Dim sOptionalToString As String = ""
                                    If fmt = FieldFormat.TypeString OrElse fmt = FieldFormat.TypeNonValidatedString Then
                                        sOptionalToString = ".tostring"
                                    End If
                                    ' -- Leave the minutes.[FieldName] code, so the macro language test this context
                                    If sW.ToLower.Contains(".contains(") Or sW.ToLower.Contains(".startswith(") Or sW.ToLower.Contains(".endswith(") Then
                                        sOptionalToString = ""
                                    End If

                                    ' The cut assumes the text from lIdxTmp is exactly "["
                                    ' plus the key plus "]". Example: for sW =
                                    ' "Minutes.[Qty]*2", bIndex is 1, lIdxTmp is 9 and the key
                                    ' has 3 characters, so the kept tail starts at 14 and is
                                    ' "*2".
                                    sW = Left(sW, bIndex - 1) & "wbs.GetMinuteFieldValue(hexID, x, """ & sVariableName & """)" & sOptionalToString & Mid(sW, lIdxTmp + Len(sVariableName) + 2)
                                    Exit For
                                End If
                                ' -- map to proper function
                                If bIsReadOnly Then
                                    ' Reached only for write targets, and only a field whose
                                    ' IsReadOnly is False passes.
                                    QDAPI.Common.MsgBox(String.Format(My.Resources.CanotWriteToReadOnlyField, sVariableName), MsgBoxStyle.Exclamation, My.Resources.FieldIsReadOnly)
                                    sReturnValue = "CANCEL"
                                    GoTo done
                                End If
                                sW = Left(sW, bIndex - 1) & "wbs.SetMinutesFieldValueByProperty(hexID, x, """ & sVariableName & """)" & Mid(sW, lIdxTmp + Len(sVariableName) + 2)
                                Exit For
                        End Select
                    Next lIdxTmp

                    ' The search resumes one character past the last reference in the
                    ' rewritten word. The inserted call names do not contain "minutes.", so
                    ' they are not matched again. The counter caps a word at 1001 passes.
                    bIndex = InStr(bIndex + 1, sW.ToLower, "minutes.".ToLower, Microsoft.VisualBasic.CompareMethod.Binary)

                    bIndexCtrl += 1
                    If bIndexCtrl > 1000 Then Exit While
                End While
                ' -- clean for keeping comment !
                sW = sW.Replace(vbLf, "")
                sW = sW.Replace(vbCr, "")
                sNew += sW + " "
            Next lIdxB
            sNew += vbNewLine
        Next lIdxA

        ' -----------------------------------------------------------------
        ' -- GLOBAL VARIABLES
        ' Processing the GlobalVariables.["Topic1"] notation --------------------------------------------------------------------------------

        sLines = Split(sNew & vbLf, vbLf)
        sNew = ""
        ' Lines are not trimmed here; each already begins with its first word because the
        ' previous pass rebuilt them with single spaces.
        For lIdxA = 0 To UBound(sLines)
            sWords = Split(sLines(lIdxA) + " ", " ")
            ' -- go through each word in current line
            For lIdxB = 0 To UBound(sWords)
                Dim sW As String = Trim(sWords(lIdxB))

                'FOR DB FIELDS NEW SYNTAX GLOBALVARIABLES.FIELD
                Dim bIndex As Integer = InStr(1, sW.ToLower, "globalvariables.".ToLower, Microsoft.VisualBasic.CompareMethod.Binary)
                '$cmacro Example VolFields.Minutes.Quantity1
                Dim bIndexCtrl As Integer = 0

                While bIndex > 0
                    'we know that after is the variable name

                    Dim bIndexB As Integer = bIndex + Len("globalvariables.")

                    For lIdxTmp As Integer = bIndexB To Len(sW) + 1
                        Dim sTempChar As String = Mid(sW.ToLower + " ", lIdxTmp, 1)
                        Select Case sTempChar
                            Case "a" To "z"
                            Case "0" To "9"
                            Case "_"
                            Case Else
                                Dim sVariableName As String = ""
                                sVariableName = Mid(sW, bIndex + Len("globalvariables."))
                                Dim bIndexC As Integer = bIndex + Len("globalvariables.")
                                For lIdxEnd As Integer = bIndexC To Len(sW) + 1
                                    Select Case Mid(sW, lIdxEnd, 1)
                                        Case ".", ")", "+", "-", "/", "*", " ", "(", ",", vbTab, "=", "<", ">"
                                            sVariableName = Mid(sW, bIndex + Len("globalvariables."), lIdxEnd - (bIndex + Len("globalvariables.")))
                                            Exit For
                                    End Select
                                Next lIdxEnd

                                ' The unescaped name is used for the lookup and in the emitted
                                ' call, while the cut below uses the length of the raw text as
                                ' typed.
                                Dim sVariableNameRaw = sVariableName
                                sVariableName = MiniMacroPreprocessor.UnescapeGlobalVarName(sVariableName)
                                ' Check it is a valid ali variable name (field name) and has the proper case in the minutes
                                Dim bIsFound As Boolean = False
                                Dim fmt As FieldFormat = FieldFormat.TypeString
                                Dim bIsReadOnly As Boolean = True
                                ' Matching works as for fields: the bracketed name is compared
                                ' case-insensitively after trimming, and the key's own casing
                                ' is what gets emitted.
                                For Each kvp In globalVariables
                                    If RemoveCommasAndBrackets(sVariableName).ToLower.Trim = "[" + kvp.Key.ToLower.Trim + "]" Then
                                        sVariableName = kvp.Key.Trim
                                        bIsFound = True
                                        fmt = ConvertGlobalVarTypeToFieldType(kvp.Value.VarType)
                                        'IT IS WRITABLE IF GLV OR SYS
                                        If Microsoft.VisualBasic.Left(sVariableName.ToUpper, 4) = "GLV_".ToUpper OrElse Microsoft.VisualBasic.Left(sVariableName.ToUpper, 4) = "SYS_".ToUpper Then
                                            If kvp.Value.Access = EGlobalVarAccess.Access_ReadOnly Then
                                                bIsReadOnly = True
                                            Else
                                                bIsReadOnly = False
                                            End If
                                        Else
                                            bIsReadOnly = True
                                        End If
                                        Exit For
                                    End If
                                Next
                                ' -- check if this variable is in a 'IF' clause
                                Dim bIsIfClause As Boolean = False
                                ' Unlike the field pass, any reference inside the first word
                                ' of a line is taken as a write target. The exception is a
                                ' Display_Message call, which reaches this pass as
                                ' "Es.PostMessageWithIcon" from the verb step above. The test
                                ' is case-sensitive and relies on that exact spelling.
                                If lIdxB = 0 AndAlso Not sWords(0).StartsWith("Es.PostMessageWithIcon") Then
                                    bIsIfClause = True
                                Else
                                    For i As Integer = lIdxB - 1 To 0 Step -1
                                        Dim st = sWords(i)
                                        st = st.Replace(vbLf, "")
                                        st = st.Replace(vbCr, "")
                                        st = st.Trim()
                                        If st = "" Then
                                        Else
                                            If st.ToLower = "then" Then
                                                bIsIfClause = True : Exit For
                                            Else
                                                Exit For
                                            End If
                                        End If
                                    Next i
                                End If

                                If bIsFound = False Then ' -- dices
                                    QDAPI.Common.MsgBox(String.Format(My.Resources.InvalidGLV, sVariableName), MsgBoxStyle.Exclamation, My.Resources.GLVDoesNotExist)
                                    sReturnValue = "CANCEL"
                                    GoTo done
                                End If

                                If bIsIfClause = False Then
                                    Dim sOptionalToString As String = ""
                                    If fmt = FieldFormat.TypeString OrElse fmt = FieldFormat.TypeNonValidatedString Then
                                        sOptionalToString = ".tostring"
                                    End If
                                    ' -- Leave the minutes.[FieldName] code, so the macro language test this context
                                    If sW.ToLower.Contains(".contains(") Or sW.ToLower.Contains(".startswith(") Or sW.ToLower.Contains(".endswith(") Then
                                        sOptionalToString = ""
                                    End If
                                    sW = Left(sW, bIndex - 1) & "wbs.GetGlobalVariableValue(""" & sVariableName & """)" & sOptionalToString & Mid(sW, lIdxTmp + Len(sVariableNameRaw))
                                    Exit For
                                End If
                                ' -- map to proper function
                                If bIsReadOnly Then
                                    QDAPI.Common.MsgBox(String.Format(My.Resources.CannotWriteToGLV, sVariableName), MsgBoxStyle.Exclamation, My.Resources.CannotWriteToGLV2)
                                    sReturnValue = "CANCEL"
                                    GoTo done
                                End If
                                sW = Left(sW, bIndex - 1) & "wbs.SetGlobalVariableByProperty(""" & sVariableName & """)" & Mid(sW, lIdxTmp + Len(sVariableNameRaw))
                                Exit For
                        End Select
                    Next lIdxTmp

                    bIndex = InStr(bIndex + 1, sW.ToLower, "globalvariables.".ToLower, Microsoft.VisualBasic.CompareMethod.Binary)

                    bIndexCtrl += 1
                    If bIndexCtrl > 1000 Then Exit While
                End While
                ' -- clean for keeping comment !
                sW = sW.Replace(vbLf, "")
                sW = sW.Replace(vbCr, "")
                sNew += sW + " "
            Next lIdxB
            sNew += vbNewLine
        Next lIdxA

        ' ---------------------------------------------------
        '$cmacro The user can restore the string stored during the analysis.
        RestoreOutsideStringsToCode(sNew, storedStrings)

        sNew = RestoreComments(sNew)
        ReplacedComments = Nothing

        sReturnValue = sNew
' Every cancellation jumps here with "CANCEL" in place of code. It skips the string and comment
' restoration and the clearing of ReplacedComments.
done:
        Return sReturnValue
    End Function

    ''' <summary>
    ''' Unknown global-variable types are treated as strings, so reads of them also get
    ''' ".tostring".
    ''' </summary>
    Private Shared Function ConvertGlobalVarTypeToFieldType(ByVal userApiFormat As EGlobalVarType) As Ixdaza.CommonApi.FieldFormat
        Select Case userApiFormat
            Case EGlobalVarType.TypeDate
                Return Ixdaza.CommonApi.FieldFormat.TypeDate
            Case EGlobalVarType.TypeNumeric
                Return Ixdaza.CommonApi.FieldFormat.TypeNumeric
            Case EGlobalVarType.TypeString
                Return Ixdaza.CommonApi.FieldFormat.TypeString
            Case Else
                Return Ixdaza.CommonApi.FieldFormat.TypeString
        End Select
    End Function


End Class
