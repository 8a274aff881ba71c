Imports System
Imports System.Collections.Generic

Imports QDAPI

''' <summary>
''' This class preprocesses a QDV Mini-Macro in order to make it more user friendly
''' It is used to adapt the more natural language of QDV macros, when used within SetDb macros, to the implementation of this "macro"
''' language: VB.NET.
''' </summary>
Friend Class QdvSetDatabaseMiniMacroPreprocessor
    Inherits MiniMacroPreprocessor

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The prefix when accessing a field of the native macro, e.g. "$SetDb." is the prefix to the function "SetDb.MyField" is 
    ''' accessing the field "MyField"
    ''' </summary>
    ''' <value>SetDb</value>
    ''' <returns>SetDb</returns>
    ''' <remarks>
    ''' We need "overrides" so that we define all these classes as derived from a common base class
    ''' </remarks>
    Public Overrides ReadOnly Property FieldAccessPrefix As String
        Get
            Return "SetDb"
        End Get
    End Property

    ''' <summary>
    ''' Basically the Macro language in this case is Vb.net
    ''' This method replaces simplified VB.NET statements in the Macro code by their VB.NET syntax
    ''' </summary>
    ''' <param name="code">The source code of the macro in minimacro language</param>
    ''' <param name="fields">A dictionary of the fields declared for the macro with their type</param>
    ''' <param name="globalVariables">The global variables declared for that macro</param>
    ''' <returns>The same code in VB.NET language</returns>
    Public Overrides Function ConvertMiniMacroCodeToVB(code As String,
                                                       fields As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType),
                                                       globalVariables As Dictionary(Of String, GlobalVariableInfo)) As String
        ' Every transformation works on tmp; the passed code is left unchanged.
        Dim tmp As String = code
        Dim ExitCommand As String

        'First remove comments to avoid being confused by exotic comments that can include functions (e.g. "now()")
        '  IMHO, this should be the first thing to do no matter what we support.
        tmp = ReplaceComments(tmp)

        '2. Store the strings outside of the mini-macro code instructions
        '  We do that to make sure we don't mess up the true strings when we replace the functions...
        Dim dicoStringsKeyAndValue As Dictionary(Of String, String) = StoreStringsOutsideCode(tmp)

        '3. Replace the functions
        tmp = ReplaceFunction(tmp, "RemoveSpaces(", "Microsoft.VisualBasic.Trim(", False)
        tmp = ReplaceFunction(tmp, "UpperCase(", "Microsoft.VisualBasic.Ucase(", False)
        tmp = ReplaceFunction(tmp, "LowerCase(", "Microsoft.VisualBasic.Lcase(", False)
        tmp = ReplaceFunction(tmp, "Length(", "Microsoft.VisualBasic.Len(", False)
        tmp = ReplaceFunction(tmp, "SubString(", "Microsoft.VisualBasic.Mid(", False)
        tmp = ReplaceFunction(tmp, "Position(", "Microsoft.VisualBasic.Instr(", False)
        ' CDate parses text using the current culture, so the same date string can convert
        ' differently on different machines.
        tmp = ReplaceFunction(tmp, "Convert_to_Date(", "CDate(", False)

        ' The pattern needs a space on each side of the word, so names such as Order are not
        ' touched. For example, "a Or b" becomes "a OrElse b". The conversion makes both operators
        ' short-circuit, so the right-hand side is skipped once the result is known.
        tmp = ReplaceFunction(tmp, " Or ", " OrElse ", True)
        tmp = ReplaceFunction(tmp, " And ", " AndAlso ", True)

        'now we are going to treat the verbs.
        'Verbs are important as they represent the added value of this language
        'relative to the original language.
        'verbs are of two types:
        '1) the ones which are simple function calls with no arguments.
        '   EX: Cancel_operation -> WasCanceled = True : Return
        '2) the ones which take parameters.
        '   2a the parameters are of a known set
        '     ex: SetCellValue Col10, Row12 = Hello World
        '   2b the parameters are of an arbitrary set:
        '     ex Display_message "Hello World"

        'for verbs of type 1 and 2a, we should do as follows:
        '-a- identify all real instances of the verb, VB.net wise

        'We perform transformations of space commands
        'Run_Macro(macroName)
        ExitCommand = AdaptVerb(tmp,
             "Run_Macro",
             "setDB.RunQdvMacro(",
             ", _ReturnedError, context)",
             My.Resources.Mini_Verb_pRUNMACRO.ToLower(),
             False)
        ' "CANCEL" from AdaptVerb aborts the whole conversion. The function then returns that word
        ' instead of code, so callers must check for it before compiling the result.
        If ExitCommand = "CANCEL" Then
            ConvertMiniMacroCodeToVB = ExitCommand
            Exit Function
        End If

        'DISPLAY_MESSAGE has one optional parameter: hideOKbutton which defaults to FALSE.
        'However user can always specify his own value for this parameter
        ExitCommand = AdaptVerb(tmp,
            "Display_Message",
            "PostMessageWithIcon(",
            ")",
            My.Resources.Mini_Verb_pSHOWMESSAGE.ToLower(),
            False)

        If ExitCommand = "CANCEL" Then
            ConvertMiniMacroCodeToVB = ExitCommand
            Exit Function
        End If

        ' The last argument is True for the verbs that take no arguments and False for the verbs
        ' that take parameters. Cancel_Operation expands to an assignment plus Return, so nothing
        ' after it on that path runs.
        ExitCommand = AdaptVerb(tmp,
                                "Cancel_Operation",
                                "WasCanceled = True : Return ",
                                "",
                                My.Resources.Mini_Verb_pCANCELOPERATION.ToLower(),
                                True)
        If ExitCommand = "CANCEL" Then
            ConvertMiniMacroCodeToVB = ExitCommand
            Exit Function
        End If

        ExitCommand = AdaptVerb(tmp,
                                "Get_Error_Message",
                                "ReturnGlobalErrorMessage()",
                                "",
                                My.Resources.Mini_Verb_pGETERRORMESSAGE.ToLower(),
                                True)
        If ExitCommand = "CANCEL" Then
            ConvertMiniMacroCodeToVB = ExitCommand
            Exit Function
        End If

        ExitCommand = AdaptVerb(tmp,
                                "Get_Error_Number",
                                "ReturnGlobalErrorNumber()",
                                "",
                                My.Resources.Mini_Verb_pGETERRORNUMBER.ToLower(),
                                True)
        If ExitCommand = "CANCEL" Then
            ConvertMiniMacroCodeToVB = ExitCommand
            Exit Function
        End If

        'First: replace tick marks so that everything in between the two doublequotes is left alone (ghosted) even if includes a mini-macro keyword
        Dim i As Integer
        Dim TickMarkEncountered As Boolean = False

        For i = 1 To Len(code)
            If Mid(tmp, i, 1) = """" Then
                If TickMarkEncountered Then
                    Mid(tmp, i, 1) = "`"
                    TickMarkEncountered = False
                Else
                    TickMarkEncountered = True
                End If
            End If
        Next

        tmp = tmp.Replace("`", """")

        Dim compt As Integer = 0
        ' This matches ".starts_with(" in any letter case and rewrites it to ".startswith(", which
        ' VB resolves to String.StartsWith. The counter ends the loop after 1001 rewrites, and any
        ' occurrences left after that stay unchanged. The ends_with loop below follows the same
        ' rule.
        While (InStr(tmp.ToLower, ".starts_with(") > 0)
            tmp = Left(tmp, InStr(tmp.ToLower, ".starts_with(") - 1) + ".startswith(" + Mid(tmp, InStr(tmp.ToLower, ".starts_with(") + Len(".starts_with("))
            compt += 1
            If compt > 1000 Then Exit While
        End While
        compt = 0
        While (InStr(tmp.ToLower, ".ends_with(") > 0)
            tmp = Left(tmp, InStr(tmp.ToLower, ".ends_with(") - 1) + ".endswith(" + Mid(tmp, InStr(tmp.ToLower, ".ends_with(") + Len(".ends_with("))
            compt += 1
            If compt > 1000 Then Exit While
        End While

        '4. Add back the strings to the code -> whether it's in comments
        Dim codeRead As String = tmp

        RestoreOutsideStringsToCode(codeRead, dicoStringsKeyAndValue)

        '5. Restore all removed comments -> that includes the original strings
        codeRead = RestoreComments(codeRead)

        '6. We don't want the ReplacedComments to grow up
        ReplacedComments = Nothing

        Return codeRead
    End Function

End Class 'QdvSetDatabaseMiniMacroPreprocessor
