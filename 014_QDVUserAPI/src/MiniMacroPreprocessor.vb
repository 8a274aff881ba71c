' Translates macro source between English keywords and the FR, ES or DE keyword resources, and
' provides text helpers that subclasses use when converting that source to VB. Both translation
' methods first swap string literal contents for numbered placeholders with
' StoreStringsOutsideCode and put them back with RestoreOutsideStringsToCode, so keyword rewriting
' never reaches quoted text. ReplaceComments and RestoreComments do the same for comment text
' through the shared ReplacedComments map, which must be filled before it can be restored.
' AdaptVerb rewrites verb calls in place and reports a syntax error by returning "CANCEL".
' ConvertMiniMacroCodeToVB and FieldAccessPrefix are left to subclasses, and NullProcessor hands
' out a pass-through instance.
Imports System.Globalization
Imports System.Resources
Imports System.Text.RegularExpressions

Public MustInherit Class MiniMacroPreprocessor

    ''' <summary>
    ''' Describes one entry of the fields map given to ConvertMiniMacroCodeToVB: the field's format
    ''' and whether it is read-only.
    ''' </summary>
    Public Structure FieldAssociatedType
        Public FieldType As Ixdaza.CommonApi.FieldFormat
        Public IsReadOnly As Boolean
    End Structure

    ''' <summary>
    ''' The first alternative matches a whole double-quoted literal, so an apostrophe or REM inside
    ''' quotes is consumed as string text and never taken as a comment. The second captures the text
    ''' after REM plus whitespace, or after an apostrophe, up to a CRLF or the end of input, with
    ''' the CRLF kept outside COMMENT_TEXT.
    ''' </summary>
    Private Shared ReadOnly vbCommentRegex As Regex = New Regex("(?<STRING>""[^""]*"")|((\bREM\s|\')(?<COMMENT_TEXT>.*)(\r\n|$))", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    ''' <summary>
    ''' Marker-to-text map written by ReplaceComments and read by RestoreComments. While it is
    ''' Nothing, RestoreComments returns its input unchanged, and each new ReplaceComments call
    ''' discards the markers of the previous one.
    ''' </summary>
    Protected ReplacedComments As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' One shared pass-through instance, so NullProcessor returns the same object every time.
    ''' </summary>
    Private Shared _NullProcessor As NullMiniMacroPreprocessor = New NullMiniMacroPreprocessor
    Public Shared ReadOnly Property NullProcessor() As MiniMacroPreprocessor
        Get
            Return _NullProcessor
        End Get
    End Property

    ''' <summary>
    ''' Converts localized keywords to English. The Mini_Lang_ and Mini_Verb_ resources of Lang and
    ''' of EN are paired by resource key, and each localized word found as a whole word, ignoring
    ''' case, is replaced by its English value. Any Lang other than FR, ES or DE reads the EN set on
    ''' both sides, so every word maps to itself.
    ''' </summary>
    Public Function TranslateCodeToEN(ByVal CodeText As String, Lang As String) As String
        Dim s As String = CodeText
        ' Literal contents are hidden behind ~\~N~\~ placeholders first so quoted keywords are not
        ' translated; s is modified in place through ByRef.
        Dim StringstobeRestored As Dictionary(Of String, String) = StoreStringsOutsideCode(s)
        Dim StringToBeReplacedInEn As New Dictionary(Of String, String)
        Dim StringToBeReplacedInLang As New Dictionary(Of String, String)
        Dim myResourceSet As ResourceSet = Nothing
        If Lang = "FR" OrElse Lang = "ES" OrElse Lang = "DE" Then
            myResourceSet = My.Resources.Resources.ResourceManager.GetResourceSet(New System.Globalization.CultureInfo(Lang), True, True)
        Else
            myResourceSet = My.Resources.Resources.ResourceManager.GetResourceSet(New System.Globalization.CultureInfo("EN"), True, True)
        End If
        ' Despite its name, StringToBeReplacedInEn receives the Lang values here, while
        ' StringToBeReplacedInLang below receives the English ones.
        For Each myResrc As DictionaryEntry In myResourceSet
            If Left(myResrc.Key.ToString, 10) = "Mini_Lang_" Then StringToBeReplacedInEn.Add(myResrc.Key.ToString, myResrc.Value.ToString)
            If Left(myResrc.Key.ToString, 10) = "Mini_Verb_" Then StringToBeReplacedInEn.Add(myResrc.Key.ToString, myResrc.Value.ToString)
        Next
        For Each myResrc As DictionaryEntry In My.Resources.Resources.ResourceManager.GetResourceSet(New System.Globalization.CultureInfo("EN"), True, True)
            If Left(myResrc.Key.ToString, 10) = "Mini_Lang_" Then StringToBeReplacedInLang.Add(myResrc.Key.ToString, myResrc.Value.ToString)
            If Left(myResrc.Key.ToString, 10) = "Mini_Verb_" Then StringToBeReplacedInLang.Add(myResrc.Key.ToString, myResrc.Value.ToString)
        Next
        ' The table is keyed by the English value and holds the localized word, and only ids
        ' present in both sets take part. Example: if one id holds "Abc" in EN and "Xyz" in Lang,
        ' the pair is ("Abc", "Xyz"). Two ids sharing an English value make ToDictionary throw an
        ' ArgumentException.
        Dim FromENTraductionTable = (From id In StringToBeReplacedInLang.Keys
                                     Where StringToBeReplacedInEn.ContainsKey(id)
                                     Let value1 = StringToBeReplacedInLang(id)
                                     Let value2 = StringToBeReplacedInEn(id)
                                     Select KeyEn = value1, keyFR = value2).ToDictionary(Function(data) data.KeyEn, Function(data) data.keyFR)
        For Each x As KeyValuePair(Of String, String) In FromENTraductionTable
            ' The localized word is placed in the pattern as is, between word boundaries. With the
            ' pair above, "xyz" becomes "Abc" while "xyzq" is left alone.
            Dim r As New Regex("\b" + x.Value + "\b", RegexOptions.IgnoreCase)
            s = r.Replace(s, x.Key)
        Next x
        ' Placeholders go back to the original literal text, so quoted content leaves the method
        ' exactly as it came in.
        RestoreOutsideStringsToCode(s, StringstobeRestored)

        Return s
    End Function

    ''' <summary>
    ''' Works in the reverse direction from TranslateCodeToEN: English keywords become the Lang
    ''' words, after the two-word form "else if" has been merged into ElseIf.
    ''' </summary>
    Public Function TranslateCodeFromEN(ByVal CodeText As String, Lang As String) As String
        Dim s As String = CodeText
        Dim StringstobeRestored As Dictionary(Of String, String) = StoreStringsOutsideCode(s)
        ' The scan reads a lowercased copy while writing into s. This works only because every
        ' replacement is seven characters long, so positions in both strings stay aligned.
        Dim Codechecklowercase As String = s.ToLower
        Dim l As Integer = Len(Codechecklowercase)
        For i As Integer = 1 To l
            ' Padding lets Mid return seven characters near the end of the text. Prefixing a space
            ' makes the Mid call below return the character before position i, or a space at
            ' position 1.
            If Mid(Codechecklowercase & Space(10), i, 7) = "else if" Then
                Dim charbefore As String = Mid(" " & Codechecklowercase, i, 1)
                If charbefore = " " OrElse charbefore = vbCr OrElse charbefore = vbLf OrElse charbefore = vbTab Then
                    Dim charafter As String = Mid(Codechecklowercase & " ", i + 7, 1)
                    If charafter = " " OrElse charafter = vbCr OrElse charafter = vbLf OrElse charafter = vbTab Then
                        ' Example: "x Else If y" matches at position 3 with a space on both sides
                        ' and becomes "x  ElseIf y", with no shift in later positions.
                        Mid(s, i, 7) = " ElseIf"
                    End If
                End If
            End If
        Next
        Dim StringToBeReplacedInEn As New Dictionary(Of String, String)
        Dim StringToBeReplacedInLang As New Dictionary(Of String, String)
        Dim myResourceSet As ResourceSet = Nothing
        If Lang = "FR" OrElse Lang = "ES" OrElse Lang = "DE" Then
            myResourceSet = My.Resources.Resources.ResourceManager.GetResourceSet(New System.Globalization.CultureInfo(Lang), True, True)
        Else
            myResourceSet = My.Resources.Resources.ResourceManager.GetResourceSet(New System.Globalization.CultureInfo("EN"), True, True)
        End If
        For Each myResrc As DictionaryEntry In myResourceSet
            If Left(myResrc.Key.ToString, 10) = "Mini_Lang_" Then StringToBeReplacedInEn.Add(myResrc.Key.ToString, myResrc.Value.ToString)
            If Left(myResrc.Key.ToString, 10) = "Mini_Verb_" Then StringToBeReplacedInEn.Add(myResrc.Key.ToString, myResrc.Value.ToString)
        Next
        For Each myResrc As DictionaryEntry In My.Resources.Resources.ResourceManager.GetResourceSet(New System.Globalization.CultureInfo("EN"), True, True)
            If Left(myResrc.Key.ToString, 10) = "Mini_Lang_" Then StringToBeReplacedInLang.Add(myResrc.Key.ToString, myResrc.Value.ToString)
            If Left(myResrc.Key.ToString, 10) = "Mini_Verb_" Then StringToBeReplacedInLang.Add(myResrc.Key.ToString, myResrc.Value.ToString)
        Next
        ' Keyed by the localized word and holding the English one. The regex below searches for
        ' the English word and writes the localized word, which is the opposite direction of
        ' TranslateCodeToEN.
        Dim FromENTraductionTable = (From id In StringToBeReplacedInEn.Keys
                                     Where StringToBeReplacedInLang.ContainsKey(id)
                                     Let value1 = StringToBeReplacedInEn(id)
                                     Let value2 = StringToBeReplacedInLang(id)
                                     Select KeyLang = value1, keyEN = value2).ToDictionary(Function(data) data.KeyLang, Function(data) data.keyEN)
        For Each x As KeyValuePair(Of String, String) In FromENTraductionTable
            Dim r As New Regex("\b" + x.Value + "\b", RegexOptions.IgnoreCase)
            s = r.Replace(s, x.Key)
        Next x
        RestoreOutsideStringsToCode(s, StringstobeRestored)
        Return s
    End Function

    Public MustOverride ReadOnly Property FieldAccessPrefix As String

    Public MustOverride Function ConvertMiniMacroCodeToVB( _
        code As String, _
        fields As Dictionary(Of String, FieldAssociatedType), _
        globalVariables As Dictionary(Of String, GlobalVariableInfo) _
    ) As String


    ''' <summary>
    ''' Replaces each case-insensitive occurrence of WordToReplace that starts the text or whose
    ''' preceding character has a code below "0" (space, parentheses, comma, + or -). When
    ''' IgnoreTestBrackets is set, every occurrence is replaced. Example: in "(Foo" the match
    ''' follows "(" and is replaced, while in "aFoo" it follows "a" and is kept. Only the preceding
    ''' character is tested, and the search resumes one character after each match, which can fall
    ''' inside inserted text.
    ''' </summary>
    Protected Function ReplaceFunction(ByVal CodeString As String, ByVal WordToReplace As String,
                                       ByVal ReplacementWord As String, ByVal IgnoreTestBrackets As Boolean) As String
        Dim InStr_Pos As Integer
        Dim InStr_From As Integer = 1
        Do While InStr(InStr_From, CodeString.ToLower, WordToReplace.ToLower) > 0
            InStr_Pos = InStr(InStr_From, CodeString.ToLower, WordToReplace.ToLower)
            If IgnoreTestBrackets OrElse InStr_Pos <= 1 OrElse Asc(Mid(CodeString, InStr_Pos - 1)) < Asc("0"c) Then
                CodeString = Left(CodeString, InStr_Pos - 1) + ReplacementWord + Mid(CodeString, InStr_Pos + Len(WordToReplace))
            End If
            InStr_From = InStr_Pos + 1
        Loop
        Return CodeString
    End Function
    ''' <summary>
    ''' Pairs quote characters from left to right. The text between each opening and closing quote
    ''' is stored under the key ~\~N~\~, with N counting from 1, and is replaced by that key in
    ''' StringToProceed. Example: x = "ab" becomes x = "~\~1~\~", with that key mapped to ab. A
    ''' doubled quote inside a literal is read as a close followed by a new open, and an unmatched
    ''' final quote leaves the rest of the text unchanged.
    ''' </summary>
    Protected Function StoreStringsOutsideCode(ByRef StringToProceed As String) As Dictionary(Of String, String)
        StoreStringsOutsideCode = New Dictionary(Of String, String)
        Dim KeyStringStartsAt As Integer = 0
        Dim KeyStringsDefinitionCount As Integer = 0
        Dim i As Integer = 1
        Do
            If i > Len(StringToProceed) Then
                Exit Do
            End If
            If Mid(StringToProceed, i, 1) = Chr(34) Then
                If KeyStringStartsAt > 0 Then
                    KeyStringsDefinitionCount += 1
                    StoreStringsOutsideCode.Add("~\~" & KeyStringsDefinitionCount.ToString & "~\~",
                                                Mid(StringToProceed, KeyStringStartsAt + 1, i - KeyStringStartsAt - 1))
                    StringToProceed = Left(StringToProceed, KeyStringStartsAt) & "~\~" & KeyStringsDefinitionCount.ToString _
                                    & "~\~" & Mid(StringToProceed, i)
                    ' Moves i to the closing quote of the rewritten text. In the example, 5 + 7 +
                    ' 1 = 13, and the increment below then steps past that quote.
                    i = KeyStringStartsAt + Len("~\~" & KeyStringsDefinitionCount.ToString & "~\~") + 1
                    KeyStringStartsAt = 0
                Else
                    KeyStringStartsAt = i
                End If
            End If
            i += 1
            ' Stops the scan after a million positions and asserts in debug builds.
            If i > 1000000 Then
                Debug.Assert(False)
                Exit Do
            End If
        Loop
    End Function

    ''' <summary>
    ''' Rewrites each Verb(param) as ReplacementStringFirst &amp; param &amp;
    ''' ReplacementStringSecond, modifying the code in place. It returns an empty string on success,
    ''' or "CANCEL" after showing a syntax message. The verb is found anywhere, ignoring case and
    ''' word boundaries, and the loop repeats while it still occurs, up to 1000 rewrites. Example:
    ''' Verb("~\~1~\~") with "Call X(" and ")" becomes Call X("~\~1~\~").
    ''' </summary>
    Protected Function AdaptVerb(ByRef CodeWithProcessedStrings As String, ByVal VerbToAdapt As String,
                                 ByVal ReplacementStringFirst As String, ByVal ReplacementStringSecond As String,
                                 ByVal ResourceToDisplay As String, ByVal NoParameter As Boolean) As String
        Dim i As Integer = 0
        Do While InStr(CodeWithProcessedStrings.ToLower, VerbToAdapt.ToLower) > 0
            ' The character right after the verb must be an opening parenthesis, so a space
            ' between the verb and "(" counts as wrong syntax.
            If Mid(CodeWithProcessedStrings, InStr(CodeWithProcessedStrings.ToLower, VerbToAdapt.ToLower) + Len(VerbToAdapt), 1) _
                    <> "(" Then
                QDAPI.Common.MsgBox("Wrong syntax at: " & ResourceToDisplay & vbCrLf & vbCrLf & "Must write: " & ResourceToDisplay & "(""<Parameter>"")",
                                MsgBoxStyle.Exclamation, My.Resources.Resources.WrongSyntax, CType(0, MsgBoxResult))
                Return "CANCEL"
            End If
            Dim ParamPosition As Integer = 0
            Dim VerbParameter As String = ""
            ' The parameter ends at the first closing parenthesis, so a nested call in the
            ' argument is cut at its own ")". When literals have already been replaced by
            ' placeholders, a parenthesis inside quotes cannot end the parameter.
            For j As Integer = InStr(CodeWithProcessedStrings.ToLower, VerbToAdapt.ToLower) + 2 To Len(CodeWithProcessedStrings)
                If Mid(CodeWithProcessedStrings, j, 1) = ")" Then
                    VerbParameter = Mid(CodeWithProcessedStrings, InStr(CodeWithProcessedStrings.ToLower, VerbToAdapt.ToLower) _
                                        + Len(VerbToAdapt) + 1,
                       j - (InStr(CodeWithProcessedStrings.ToLower, VerbToAdapt.ToLower) + Len(VerbToAdapt) + 1))
                    ParamPosition = j + 1
                    Exit For
                End If
            Next j
            ' No closing parenthesis was found anywhere after the verb.
            If ParamPosition = 0 Then
                QDAPI.Common.MsgBox(My.Resources.Resources.WrongSyntaxAt & " " & ResourceToDisplay & vbCrLf & vbCrLf & My.Resources.Resources.MustWrite _
                                & " " & ResourceToDisplay & "(""" & IIf(NoParameter, "", "<Parameter>").ToString & """)", MsgBoxStyle.Exclamation, My.Resources.Resources.WrongSyntax, CType(0, MsgBoxResult))
                Return "CANCEL"
            End If
            CodeWithProcessedStrings = Left(CodeWithProcessedStrings, InStr(CodeWithProcessedStrings.ToLower, VerbToAdapt.ToLower) - 1) _
                    & ReplacementStringFirst & VerbParameter & ReplacementStringSecond & Mid(CodeWithProcessedStrings, ParamPosition)
            i += 1
            If i > 1000 Then Exit Do ' not more than 1000 replacements
        Loop
        Return ""
    End Function

    ''' <summary>
    ''' Walks the quoted spans the same way StoreStringsOutsideCode does. Each span whose content is
    ''' a known ~\~...~\~ key is swapped back to its stored text, and other spans are left as they
    ''' are. The index then moves to the closing quote, so the restored text is not rescanned.
    ''' </summary>
    Protected Sub RestoreOutsideStringsToCode(ByRef StringToProceed As String, ByVal ReplacedStrings As Dictionary(Of String, String))
        Dim KeyStringStartsAt As Integer = 0
        Dim KeyStringsDefinitionCount As Integer = 0
        Dim i As Integer = 1
        Do
            If i > Len(StringToProceed) Then
                Exit Do
            End If
            If Mid(StringToProceed, i, 1) = Chr(34) Then
                If KeyStringStartsAt > 0 Then
                    KeyStringsDefinitionCount += 1
                    Dim CurrentKey As String = Mid(StringToProceed, KeyStringStartsAt + 1, i - KeyStringStartsAt - 1)
                    If Len(CurrentKey) > 5 AndAlso Left(CurrentKey, 3) = "~\~" AndAlso Right(CurrentKey, 3) = "~\~" AndAlso ReplacedStrings.ContainsKey(CurrentKey) Then
                        StringToProceed = Left(StringToProceed, KeyStringStartsAt) & ReplacedStrings.Item(CurrentKey).ToString & Mid(StringToProceed, i)
                        i = KeyStringStartsAt + Len(ReplacedStrings.Item(CurrentKey).ToString) + 1
                    End If
                    KeyStringStartsAt = 0
                Else
                    KeyStringStartsAt = i
                End If
            End If
            i += 1
            If i > 1000000 Then
                Debug.Assert(False)
                Exit Do
            End If
        Loop
    End Sub

    Protected Function RemoveCommasAndBrackets(ByVal FieldIn As String) As String
        FieldIn = FieldIn.Replace(",", "").Replace("(", "").Replace(")", "")
        Return FieldIn
    End Function

    ''' <summary>
    ''' Subs "." with "___"
    ''' </summary>
    Public Shared Function EscapeGlobalVarName(ByVal varName As String) As String
        ' A name that already contains ___ comes back from UnescapeGlobalVarName with dots, so
        ' only names without ___ round-trip.
        Return varName.Replace(".", "___")
    End Function

    ''' <summary>
    ''' Subs "___" with "."
    ''' </summary>
    Protected Friend Shared Function UnescapeGlobalVarName(ByVal varName As String) As String
        Return varName.Replace("___", ".")
    End Function

    ''' <summary>
    ''' split the If Then blocks in the code block
    ''' </summary>
    Protected Function BuildCodeBlocks(ByVal Code As String) As String()
        ' The split ignores case and drops the delimiter. Text after the last End If becomes the
        ' final element, and code with no End If comes back as a single element. Matching ignores
        ' word boundaries and quotes, and End If written with two spaces is not a delimiter.
        Dim Delimiter As String = "End If"
        Return Regex.Split(Code, Delimiter, RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' Replaces each comment's text with a numbered marker, keeps the REM or apostrophe and the
    ''' line break, and records the original text in a fresh ReplacedComments.
    ''' </summary>
    Protected Function ReplaceComments(code As String) As String
        ReplacedComments = New Dictionary(Of String, String)
        Return vbCommentRegex.Replace(code, New MatchEvaluator(AddressOf ReplaceCommentText))
    End Function

    Private Function ReplaceCommentText(m As Match) As String
        Dim res As String = m.ToString
        Dim g As Group = m.Groups("COMMENT_TEXT")
        ' Matches on string literals have no COMMENT_TEXT group and are returned untouched.
        If g.Success Then
            ' The number is the count before adding, so markers start at 0. The closing !#! stops
            ' marker 1 from matching inside marker 10 when RestoreComments replaces by plain text.
            Dim hash As String = "comment!#!" & ReplacedComments.Count & "!#!"
            ' The group index is relative to the whole input, so subtracting the match index
            ' locates the comment within the matched text.
            Dim beginIdx As Integer = g.Index - m.Index
            res = res.Substring(0, beginIdx) & hash & res.Substring(beginIdx + g.Length)
            ReplacedComments.Add(hash, g.Value)
        End If
        Return res
    End Function

    Protected Function RestoreComments(code As String) As String
        If ReplacedComments IsNot Nothing Then
            ' Replacement is plain text over the whole code, so the marker text is restored
            ' wherever it appears.
            For Each pair As KeyValuePair(Of String, String) In ReplacedComments
                code = code.Replace(pair.Key, pair.Value)
            Next
        End If
        Return code
    End Function
End Class


''' <summary>
''' Pass-through converter that returns the macro code unchanged and reports a fixed field access
''' prefix.
''' </summary>
Class NullMiniMacroPreprocessor
    Inherits MiniMacroPreprocessor


    Public Sub New()
    End Sub

    Public Overrides Function ConvertMiniMacroCodeToVB(code As String, fields As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType), globalVariables As Dictionary(Of String, GlobalVariableInfo)) As String
        Return code
    End Function

    Public Overrides ReadOnly Property FieldAccessPrefix As String
        Get
            Return "Minutes"
        End Get
    End Property
End Class
