' Translates mini-macro source into Visual Basic source for article-database macros. It returns
' the generated code, or the sentinel "CANCEL" when a verb or a field reference is rejected.
' Comments and strings are set aside first, function names and verbs are rewritten, and then each
' line is split into space-separated words so that each Article.[Name] reference becomes an
' articleDB.ArticleFieldValue(rowId, "Name") call. Field names are checked against the supplied
' fields dictionary, writes to read-only fields are refused, and the inherited ReplacedComments
' member is set to Nothing at the end.
Imports Ixdaza.CommonApi

Friend Class ArticleDatabaseMiniMacroPreprocessor
  Inherits MiniMacroPreprocessor

  ''' <summary>
  ''' Lower-cased with a trailing dot, this prefix becomes "article.", which the word scan searches
  ''' for case-insensitively to find field references.
  ''' </summary>
  Public Overrides ReadOnly Property FieldAccessPrefix() As String
    Get
      Return "Article"
    End Get
  End Property


  '<summary>Conversione del codice mini macro in VB</summary>
  Public Overrides Function ConvertMiniMacroCodeToVB(ByVal code As String, ByVal fields As Dictionary(Of String, FieldAssociatedType), globalVariables As Dictionary(Of String, GlobalVariableInfo)) As String

    Dim xCode As String = code

    'Sostituzione delle modifiche alla sintassi della mini macro
    xCode = ReplaceComments(xCode)
    ' The returned dictionary is passed back to RestoreOutsideStringsToCode after all rewriting,
    ' so the two calls stay paired.
    Dim stringOutsideCode As Dictionary(Of String, String) = StoreStringsOutsideCode(xCode)

    ' Each mapping turns a mini-macro function name into its VB runtime equivalent; further down,
    ' Or and And become the short-circuit OrElse and AndAlso, matched only with surrounding
    ' spaces.
    xCode = ReplaceFunction(xCode, "RemoveSpaces(", "Microsoft.VisualBasic.Trim(", False)
    xCode = ReplaceFunction(xCode, "UpperCase(", "Microsoft.VisualBasic.Ucase(", False)
    xCode = ReplaceFunction(xCode, "LowerCase(", "Microsoft.VisualBasic.Lcase(", False)
    xCode = ReplaceFunction(xCode, "Length(", "Microsoft.VisualBasic.Len(", False)
    xCode = ReplaceFunction(xCode, "SubString(", "Microsoft.VisualBasic.Mid(", False)
    xCode = ReplaceFunction(xCode, "Position(", "Microsoft.VisualBasic.Instr(", False)
    xCode = ReplaceFunction(xCode, "Convert_to_Date(", "CDate(", False)
    xCode = ReplaceFunction(xCode, " Or ", " OrElse ", True)
    xCode = ReplaceFunction(xCode, " And ", " AndAlso ", True)

    Dim VerbResult As String

    ' Any verb adaptation can fail, and a "CANCEL" result is passed straight up so the caller gets
    ' the sentinel instead of partial code.
    VerbResult = AdaptVerb(xCode, "Display_Message", _
                   "articleDB.PostMessageWithIcon(", _
                       ")", My.Resources.Mini_Verb_pSHOWMESSAGE.ToLower, False)
    If VerbResult = "CANCEL" Then Return "CANCEL"

    VerbResult = AdaptVerb(xCode, "Cancel_Operation", _
                          "WasCanceled = True : Return ", _
                             "", My.Resources.Mini_Verb_pCANCELOPERATION.ToLower, True)
    If VerbResult = "CANCEL" Then Return "CANCEL"

    VerbResult = AdaptVerb(xCode, "Exit_Request", _
                          "_RequestForExit = true : Return", _
                             "", My.Resources.Mini_Verb_pEXITREQUEST.ToLower, True)
    If VerbResult = "CANCEL" Then Return "CANCEL"


    VerbResult = AdaptVerb(xCode, "Delete_Article", _
                         "articleDB.DeleteArticle(rowId", _
                            ")", My.Resources.Mini_Verb_pDELETEARTICLE.ToLower, True)
    If VerbResult = "CANCEL" Then Return "CANCEL"


    ' PASSO 1
    ' cambiamento del contenuto delle stringhe

    Dim flagIsText As Boolean = False

    ' Toggles an in-text flag at each double quote and marks each closing quote with a backtick;
    ' the loop bound comes from the input code, not from xCode.
    For i As Integer = 1 To Len(code)
      If Mid(xCode, i, 1) = """" Then
        If flagIsText Then
          Mid(xCode, i, 1) = "`"

          flagIsText = False
        Else
          flagIsText = True

        End If

      End If

    Next i

    ' Turns the marks back into double quotes; any backtick already in the code becomes a double
    ' quote too.
    xCode = xCode.Replace("`", """")


    '
    ' PASSO 1 terminato
    '


    '____________________________________________________________________________
    ' GESTIONE: .starts_with(
    '
    Dim lx1 As Integer
    lx1 = 0
    ' The search runs on the lower-cased text, so .Starts_With( in any casing becomes
    ' .startswith(; the counter ends the rewrite after 1001 passes.
    While (InStr(xCode.ToLower, ".starts_with(") > 0)

      xCode = Left(xCode, InStr(xCode.ToLower, ".starts_with(") - 1) & _
        ".startswith(" & Mid(xCode, InStr(xCode.ToLower, ".starts_with(") + Len(".starts_with("))

      lx1 = lx1 + 1 : If lx1 > 1000 Then Exit While
    End While


    '____________________________________________________________________________
    ' GESTIONE: .ends_with(
    '
    lx1 = 0
    ' Same rewrite for .ends_with(, with the same pass limit.
    While (InStr(xCode.ToLower, ".ends_with(") > 0)

      xCode = Left(xCode, InStr(xCode.ToLower, ".ends_with(") - 1) & _
        ".endswith(" & Mid(xCode, InStr(xCode.ToLower, ".ends_with(") + Len(".ends_with("))

      lx1 = lx1 + 1 : If lx1 > 1000 Then Exit While
    End While


    '________________________________________________________________________________
    Dim xarr As String()
    ' Appending vbLf ensures at least one element; each line is then trimmed, so indentation is
    ' dropped from the output.
    xarr = Split(xCode & vbLf, vbLf)
    Dim txt As String
    txt = ""
    For i As Integer = 0 To UBound(xarr)
      Dim s As String = xarr(i).Trim


      Dim arr As String()
      ' The extra space gives a trailing empty word, and consecutive spaces give empty words; each
      ' word is re-emitted followed by one space, so spacing inside the line survives.
      arr = Split(s + " ", " ")

      For j As Integer = 0 To UBound(arr)

        ' via libera al codice!
        Dim fieldPrefix As String = FieldAccessPrefix.ToLower + "."
        Dim x As String = Trim(arr(j))

        ' pos is 1-based, and zero means the word holds no field reference.
        Dim pos As Integer = InStr(1, x.ToLower, fieldPrefix.ToLower)

        Dim lx As Integer
        lx = 0
        Do While (pos > 0)

          Dim posEndOfField As Integer = pos + Len(fieldPrefix)



          ' trovo la prima posizione non allineabile al simbolo iniziale
          For ky As Integer = posEndOfField To Len(x) + 1

            ' Finds the first character after the prefix that is not a letter, digit or
            ' underscore, and the appended space ensures one exists. For Article.[Code] this is
            ' the opening bracket, so ky equals posEndOfField.
            Dim y As String = Mid(x.ToLower & " ", ky, 1)
            If y < "a" OrElse y > "z" Then
              If y < "0" OrElse y > "9" Then
                If y <> "_" Then


                  Dim fieldNameToConvert As String = ""
                  ' The name runs to the first terminator character, or to the end of the word if
                  ' none follows, and keeps its brackets: Article.[Code].ToString gives "[Code]".
                  fieldNameToConvert = Mid(x, pos + Len(fieldPrefix))

                  posEndOfField = pos + Len(fieldPrefix)

                  For kEnd As Integer = posEndOfField To Len(x) + 1
                    Select Case Mid(x, kEnd, 1)
                      Case ".", ")", "+", "-", "/", "*", " ", "(", ",", vbTab, "=", "<", ">"
                        ' OK terminatore campo
                      Case Else
                        Continue For

                    End Select
                    fieldNameToConvert = Mid(x, pos + Len(fieldPrefix), kEnd - (pos + Len(fieldPrefix)))
                    Exit For
                  Next

                  '-------------------------------------------------------------------------------
                  Dim recognizedField As Boolean = False
                  ' These defaults only stand until a field matches; an unmatched name cancels the
                  ' whole conversion below.
                  Dim fieldFormat As FieldFormat = FieldFormat.Decimal, fieldIsReadOnly As Boolean = True

                  ' Errore il campo indicato non esiste!
                  For Each col As KeyValuePair(Of String, MiniMacroPreprocessor.FieldAssociatedType) In fields

                    ' Only the bracketed form can match, compared case-insensitively. On a match,
                    ' the name takes the dictionary key's spelling, which goes into the generated
                    ' call.
                    If RemoveCommasAndBrackets(fieldNameToConvert).ToLower.Trim = "[" & col.Key.ToLower.Trim & "]" Then
                      fieldNameToConvert = col.Key.Trim

                      recognizedField = True
                      fieldFormat = col.Value.FieldType
                      fieldIsReadOnly = col.Value.IsReadOnly

                      Exit For
                    End If
                  Next
                  '-------------------------------------------------------------------------------
                  ' Cerco di capire se il campo è oggetto di scrittura o di lettura 


                  Dim fieldIsWrite As Boolean = False


                  ' Questo è il caso del Set in una stringa
                  If j = 0 And arr(0).Trim.ToLower.StartsWith(fieldPrefix.ToLower + "[" + fieldNameToConvert.ToLower) Then
                    ' 11/03/2019
                    fieldIsWrite = True
                  Else

                    ' Analizzo le parole al contorno del campo
                    ' 11/03/2019
                    For jx As Integer = j - 1 To 0 Step -1
                      Dim parola As String = arr(jx)

                      parola = parola.Replace(vbLf, "")
                      parola = parola.Replace(vbCr, "")
                      parola = parola.Trim
                      If parola = "" Then Continue For

                      If parola.ToLower = "then" Then
                        fieldIsWrite = True
                      End If
                      Exit For

                    Next

                  End If
                  ' An unknown field shows a message and aborts with "CANCEL".
                  If recognizedField = False Then
                    QDAPI.Common.MsgBox(String.Format(My.Resources.InvalidField, fieldNameToConvert), MsgBoxStyle.Exclamation, My.Resources.FieldDoesNotExist, CType(0, MsgBoxResult))
                    Return "CANCEL"
                  End If
                  ' For Article.[Code] with ky on "[", the text kept after the reference starts at
                  ' ky + Len("Code") + 2, just past "]". So name and brackets are fully replaced
                  ' by articleDB.ArticleFieldValue(rowId, "Code").
                  If fieldIsWrite = False Then

                    Dim toStringString As String = ""

                    ' Reads of Decimal or Date fields get .tostring appended, except when the same
                    ' word calls .contains(, .startswith( or .endswith(.
                    If fieldFormat = FieldFormat.Decimal OrElse fieldFormat = FieldFormat.Date Then
                      toStringString = ".tostring"
                    End If

                    ' WAH!!! ??? correzione.
                    If x.ToLower.Contains(".contains(") Or
                       (x.ToLower.Contains(".startswith(")) Or (x.ToLower.Contains(".endswith(")) Then
                      toStringString = ""
                    End If

                    ' SOSTITUISCO IL NOME DEL CAMPO CON LA FUNZIONE 
                    x = Left(x, pos - 1) + "articleDB.ArticleFieldValue(rowId, """ +
                      fieldNameToConvert + """)" + toStringString + Mid(x, ky + Len(fieldNameToConvert) + 2)
                  Else

                    ' 11/03/2019 Algoritmo non basta analizzare l'ultima parola prima del campo
                    ' es.  Set   Article["Notes"].TEXT    ....

                    If fieldIsReadOnly Then
                      ' Writing to a read-only field shows a message and aborts the conversion.
                      QDAPI.Common.MsgBox(String.Format(My.Resources.CanotWriteToReadOnlyField, fieldNameToConvert), MsgBoxStyle.Exclamation, My.Resources.FieldIsReadOnly, CType(0, MsgBoxResult))
                      Return "CANCEL"
                    End If

                    ' SOSTITUISCO IL NOME DEL CAMPO CON LA FUNZIONE 
                    x = Left(x, pos - 1) + "articleDB.ArticleFieldValue(rowId, """ +
                      fieldNameToConvert + """)" + Mid(x, ky + Len(fieldNameToConvert) + 2)
                  End If

                  ' Leaves the character scan once the reference is replaced. The next search
                  ' starts one past pos in the rewritten word, and the inserted call text holds no
                  ' "article.", so it is not matched again.
                  Exit For

                End If
              End If
            End If

          Next

          ' Cerco il successivo:
          pos = InStr(pos + 1, x.ToLower, fieldPrefix.ToLower)

          ' VIA LIBERA AL CODICE!
          lx = lx + 1 : If lx > 1000 Then Exit Do

        Loop
        ' Line breaks are stripped from each word because each line is closed with vbCrLf below.
        x = x.Replace(vbLf, "")
        x = x.Replace(vbCr, "")

        txt = txt & x & " "

        ' Fine nome var
      Next j

      ' A capo
      txt = txt & vbCrLf

    Next i
    ' Strings set aside before the rewriting are put back, followed by the comments.
    RestoreOutsideStringsToCode(txt, stringOutsideCode)
    txt = RestoreComments(txt)

    ReplacedComments = Nothing

    ' The result has one vbCrLf-terminated line per input line, with a space after each word.
    Return txt
  End Function

End Class
