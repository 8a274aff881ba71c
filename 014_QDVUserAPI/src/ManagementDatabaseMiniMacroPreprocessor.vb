' Turns a mini-macro snippet into VB code for the management database. Comments and quoted strings
' are taken out first, so that keyword replacement only touches code. Function names are then
' mapped to Microsoft.VisualBasic calls, Or and And become short-circuit operators, and each verb
' is rewritten into a managementDb call or a control statement. If any verb conversion yields
' CANCEL, that word is returned instead of code. Finally the .starts_with and .ends_with names are
' rewritten, and the strings and comments are put back.
Imports Microsoft.VisualBasic

Friend Class ManagementDatabaseMiniMacroPreprocessor
    Inherits MiniMacroPreprocessor

    ''' <summary>
    ''' The same object name appears in the generated Run_Macro and Set_Macro_Button calls.
    ''' </summary>
    Public Overrides ReadOnly Property FieldAccessPrefix() As String
        Get
            Return "managementDb"
        End Get
    End Property

    Public Overrides Function ConvertMiniMacroCodeToVB(code As String, fields As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType), globalVariables As Dictionary(Of String, GlobalVariableInfo)) As String

        Dim RetStr As String
        Dim StrList As Dictionary(Of String, String)

        Dim LineStr As String
        LineStr = code

        ' Change comments to ""
        LineStr = ReplaceComments(LineStr)

        ' Search for strings (starting and i=nding with "), store them, and replace them with "`text`"
        StrList = StoreStringsOutsideCode(LineStr)

        ' Replace functions
        LineStr = ReplaceFunction(LineStr, "RemoveSpaces(", "Microsoft.VisualBasic.Trim(", False)
        LineStr = ReplaceFunction(LineStr, "UpperCase(", "Microsoft.VisualBasic.Ucase(", False)
        LineStr = ReplaceFunction(LineStr, "LowerCase(", "Microsoft.VisualBasic.Lcase(", False)
        LineStr = ReplaceFunction(LineStr, "Length(", "Microsoft.VisualBasic.Len(", False)
        LineStr = ReplaceFunction(LineStr, "SubString(", "Microsoft.VisualBasic.Mid(", False)
        LineStr = ReplaceFunction(LineStr, "Position(", "Microsoft.VisualBasic.Instr(", False)
        LineStr = ReplaceFunction(LineStr, "Convert_to_Date(", "CDate(", False)  ' Use probably a date type variable !!!
        ' The spaces on both sides are part of the match, so "a Or b" becomes "a OrElse b", while
        ' "a Or(b)" is left unchanged.
        LineStr = ReplaceFunction(LineStr, " Or ", " OrElse ", True)
        LineStr = ReplaceFunction(LineStr, " And ", " AndAlso ", True)

        ' Compute verbs.
        Select Case AdaptVerb(LineStr, "Run_Macro", "managementDb.RunIxdazaMacro(", ", _ReturnedError, Context)",
                              My.Resources.Mini_Verb_pRUNMACRO.ToLower, False)
            Case Is = "CANCEL"
                Return "CANCEL"
        End Select

        Select Case AdaptVerb(LineStr, "Set_Macro_Button", "managementDb.SetMacroButton(", ")",
                              My.Resources.Mini_Verb_pSETMACROBUTTON.ToLower, False)
            Case Is = "CANCEL"
                Return "CANCEL"
        End Select

        Select Case AdaptVerb(LineStr, "Display_Message", "PostMessageWithIcon(", ")",
                              My.Resources.Mini_Verb_pSHOWMESSAGE.ToLower, False)
            Case Is = "CANCEL"
                Return "CANCEL"
        End Select

        ' Cancel_Operation becomes a flag assignment followed by a bare Return, which ends the
        ' generated routine at that point.
        Select Case AdaptVerb(LineStr, "Cancel_Operation", "canceled = True : Return ", "",
                              My.Resources.Mini_Verb_pCANCELOPERATION.ToLower, True)
            Case Is = "CANCEL"
                Return "CANCEL"
        End Select

        Select Case AdaptVerb(LineStr, "Get_Error_Message", "ReturnGlobalErrorMessage()", "",
                              My.Resources.Mini_Verb_pGETERRORMESSAGE.ToLower, True)
            Case Is = "CANCEL"
                Return "CANCEL"
        End Select

        Select Case AdaptVerb(LineStr, "Get_Error_Number", "ReturnGlobalErrorNumber()", "",
                              My.Resources.Mini_Verb_pGETERRORNUMBER.ToLower, True)
            Case Is = "CANCEL"
                Return "CANCEL"
        End Select

        ' The quotes are toggled as they are scanned, so every second double quote becomes a
        ' backtick. The Replace that follows then turns every backtick, including ones already in
        ' the text, back into a double quote.
        Dim Bool As Boolean = False
        For count As Integer = 1 To Len(code)
            If Mid(LineStr, count, 1) = """" Then
                If Bool Then
                    Mid(LineStr, count, 1) = "`"
                    Bool = False
                Else
                    Bool = True
                End If
            End If
        Next

        LineStr = LineStr.Replace("`", """")

        Dim nbLoop As Integer = 0
        nbLoop = 0
        ' The search ignores case, but the replacement is always lowercase. For example,
        ' "Name.Starts_With(" becomes "Name.startswith(", which VB still resolves because it is
        ' case-insensitive. The limit of 1000 passes bounds the loop.
        While InStr(LineStr.ToLower, ".starts_with(") > 0
            LineStr = Left(LineStr, InStr(LineStr.ToLower, ".starts_with(") - 1) + ".startswith(" + Mid(LineStr, InStr(LineStr.ToLower, ".starts_with(") + Len(".starts_with("))
            nbLoop += 1
            If nbLoop > 1000 Then
                ' infinite loop
                Exit While
            End If
        End While

        nbLoop = 0
        While InStr(LineStr.ToLower, ".ends_with(") > 0
            LineStr = Left(LineStr, InStr(LineStr.ToLower, ".ends_with(") - 1) + ".endswith(" + Mid(LineStr, InStr(LineStr.ToLower, ".ends_with(") + Len(".ends_with("))
            nbLoop += 1
            If nbLoop > 1000 Then
                ' infinite loop
                Exit While
            End If
        End While

        RetStr = LineStr

        ' Restore all strings
        RestoreOutsideStringsToCode(RetStr, StrList)

        RetStr = RestoreComments(RetStr)
        ' The stored comments are cleared so that the next conversion does not reuse them.
        ReplacedComments = Nothing

        Return RetStr
    End Function

End Class
