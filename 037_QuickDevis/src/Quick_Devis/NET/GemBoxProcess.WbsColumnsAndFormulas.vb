' Maps each WBS level's configured field names to columns of the BoQ workbook's first worksheet,
' resolves the level's minute-label fields, and parses NUM2WORDS(...) field formulas.
' GetColumnPositionInAllWBS walks every level of ds.PatternWBS. Each field first passes through
' GetFieldFromFormula, which reduces a NUM2WORDS wrapper to its first argument through
' GetNumToWordsSettings, so the column lookup sees the underlying field name.
' GetTextFromFormulaNum2Words reuses the same parser to pick one of four argument forms and turn a
' number into words. Parse errors travel as a non-empty message string, not as exceptions.
Imports MelneRia
Imports QDAPI
Imports Ixdaza.Macro.SpreadsheetGear
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing

Namespace Quick_Devis.NET
Partial Friend Class GemBoxProcess

    ''' <summary>
    ''' Fills FieldsPosition and ColumnIDForMinutesOfWBS in place for every level. A field with no
    ''' matching column ends with position -1, and a minute label with no matching VarcolsMinutes
    ''' key ends as "" after a warning.
    ''' </summary>
    Private Sub GetColumnPositionInAllWBS(ByRef ds As GemBoxProcess.DocumentSettings)

        Dim ws As SpreadsheetGear.Advanced.Cells.IValues
        ' Only the first worksheet of the active BoQ workbook is searched, through its IValues
        ' interface.
        ws = CType(frmEstimate.wbViewBoQ.ActiveWorkbook.Worksheets(1), SpreadsheetGear.Advanced.Cells.IValues)
        Dim x As Object
        For i = 0 To ds.PatternWBS.Length - 1  ' loop on all WBS or DPGF level
            For j = 0 To ds.PatternWBS(i).Fields.Length - 1 'loop in fields of this WBS level
                ' Field names are uppercased before matching, so a NUM2WORDS wrapper is recognized
                ' in any case and the extracted name is uppercase too.
                x = UCase(ds.PatternWBS(i).Fields(j))
                x = GetFieldFromFormula(x)
                If x <> "" Then
                    Dim FoundPosition As Boolean = FindInSpreadsheet(ws, x, i, j)

                    ' dans le cas où la colonne n'est pas trouvée, on cherche une colonne ayant le nom _champ
                    If Not FoundPosition Then
                        'donc à priori, il n"y a pas de colonne ayant le nom du champ (Id_champ)
                        If UCase(Strings.Left(x & Space(4), 4)) = "WBS_" Then
                            ' Retries without the prefix: "WBS_PRICE" is padded to "WBS_PRICE
                            ' ", Mid from 5 gives "PRICE    ", and Trim gives "PRICE". The padding
                            ' keeps Left and Mid meaningful for names shorter than the prefix.
                            Dim y As String = Trim(Mid(x & Space(5), 5))
                            FoundPosition = FindInSpreadsheet(ws, y, i, j)
                        Else
                            ' Otherwise retries with the prefix, so "PRICE" becomes "WBS_PRICE".
                            Dim y As String = "WBS_" & x
                            FoundPosition = FindInSpreadsheet(ws, y, i, j)
                        End If
                    End If


                    ' Only the not-found case writes FieldsPosition here; a found position is not
                    ' set in this method.
                    If Not FoundPosition Then
                        ds.PatternWBS(i).FieldsPosition(j) = -1
                    End If
                Else
                    ds.PatternWBS(i).FieldsPosition(j) = -1
                End If
            Next

            If ds.PatternWBS(i).ContainsMinutes Then
                ' POSITIONS DES COLONNES CONTENANT LES LIBELLES DE MINUTES

                ' loop in all declared Minutes for this WBS level
                For j = 0 To ds.PatternWBS(i).FieldsOfMinutesOfWBS.Length - 1
                    ' Unlike the fields above, minute names are not uppercased, so a NUM2WORDS
                    ' argument keeps its case. The key match below ignores case anyway.
                    x = ds.PatternWBS(i).FieldsOfMinutesOfWBS(j)
                    x = GetFieldFromFormula(x)
                    If x <> "" Then ' Et s'il y en a pour ce niveau
                        ' We verify the syntax of this given field
                        Dim bn As Boolean = False
                        For Each cle As String In VarcolsMinutes.Keys
                            If UCase(cle) = UCase(x) Then
                                ' Stores the key's own spelling from VarcolsMinutes rather than
                                ' the configured spelling.
                                ds.PatternWBS(i).ColumnIDForMinutesOfWBS(j) = cle
                                bn = True
                                Exit For
                            End If
                        Next
                        If Not bn Then
                            ' Warns once for each unknown mnemonic, and processing continues with
                            ' an empty ID for that slot.
                            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.MnemonicIsNotValidMinOfWBS, x),
                                       MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                                       My.Resources.Resources.General_Warning, 0)
                            ds.PatternWBS(i).ColumnIDForMinutesOfWBS(j) = ""
                        End If
                    Else
                        ds.PatternWBS(i).ColumnIDForMinutesOfWBS(j) = ""
                    End If
                Next

            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns the first argument of a NUM2WORDS(...) formula, or the input unchanged when the
    ''' input is not one; "num2words(TOTAL,EN)" gives "TOTAL". On a malformed formula the parser's
    ''' message is shown and the original untrimmed text is returned.
    ''' </summary>
    Private Function GetFieldFromFormula(ByVal FieldName As String) As String

        Dim leftstr As String, x As String
        Dim TrimmedName As String = Trim(FieldName)
        ' Padding lets Left take ten characters even from a short name, so "A" compares as "A
        ' " and fails cleanly.
        leftstr = UCase(TrimmedName) & Space(20)
        leftstr = Strings.Left(leftstr, Len("NUM2WORDS("))
        If leftstr = "NUM2WORDS(" Then
            Dim NameOfField As String = "", langcode As String = "", SingularCurrency As String = "", PluralCurrency As String = "",
            SingularCents As String = "", PluralCents As String = "", GenderCurrency As ConvertNumToWords.Gender = 0,
            GenderCent As ConvertNumToWords.Gender = 0, SyntaxType As Integer = 0

            x = GetNumToWordsSettings(TrimmedName, NameOfField, langcode, SingularCurrency, PluralCurrency, SingularCents, PluralCents,
                                  GenderCurrency, GenderCent, SyntaxType)
            If x = "" Then
                ' NameOfField is the raw text before the first comma, and it is not trimmed.
                GetFieldFromFormula = NameOfField
            Else
                MdlCommonQDV.MsgBox(x, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "", 0)
                GetFieldFromFormula = FieldName
            End If

        Else
            GetFieldFromFormula = FieldName
        End If
    End Function
    ''' <summary>
    ''' Converts Value to words as Formula directs. A parse error message is returned as the text
    ''' itself, so it appears wherever the result is written.
    ''' </summary>
    Private Function GetTextFromFormulaNum2Words(ByVal Value As Double, ByVal Formula As String) As String
        Dim NameOfField As String, langcode As String, SingularCurrency As String, PluralCurrency As String,
            SingularCents As String, PluralCents As String, GenderCurrency As ConvertNumToWords.Gender,
            GenderCent As ConvertNumToWords.Gender, SyntaxType As Integer, x As String

        NameOfField = "" : langcode = "" : SingularCurrency = "" : PluralCurrency = ""
        SingularCents = "" : PluralCents = ""

        x = GetNumToWordsSettings(Formula, NameOfField, langcode, SingularCurrency, PluralCurrency, SingularCents, PluralCents,
                                  GenderCurrency, GenderCent, SyntaxType)
        If x = "" Then
            Dim NumToWords As New ConvertNumToWords()
            If SyntaxType = 0 Then
                ' The one-argument form uses the document language from ds.
                GetTextFromFormulaNum2Words = NumToWords.NumToText(Value, ds.language, "", "", 0, "", "", 0)
            Else
                If SyntaxType = 1 Then
                    GetTextFromFormulaNum2Words = NumToWords.NumToText(Value, langcode, "", "", 0, "", "", 0)
                Else
                    If SyntaxType = 2 Then
                        ' The conversion call takes plural before singular, the reverse of the
                        ' formula's order. Genders stay 0 in this form.
                        GetTextFromFormulaNum2Words = NumToWords.NumToText(Value, langcode, PluralCurrency, SingularCurrency, 0,
                                                                           PluralCents, SingularCents, 0)
                    Else
                        If SyntaxType = 3 Then
                            GetTextFromFormulaNum2Words = NumToWords.NumToText(Value, langcode, PluralCurrency, SingularCurrency, GenderCurrency,
                                                                           PluralCents, SingularCents, GenderCent)
                        Else
                            GetTextFromFormulaNum2Words = "Wrong Syntax in NUM2WORDS statement!"
                        End If
                    End If
                End If
            End If
        Else
            GetTextFromFormulaNum2Words = x
        End If
    End Function

    ''' <summary>
    ''' Parses
    ''' "NUM2WORDS(field[,lang[,singCur,plurCur,singCents,plurCents[,genderCur,genderCents]]])" into
    ''' the ByRef outputs and sets SyntaxType 0 to 3 by argument count. It returns "" on success or
    ''' an error message, and leaves outputs beyond the given form untouched.
    ''' </summary>
    Private Function GetNumToWordsSettings(ByVal GivenString As String, ByRef NameOfField As String, ByRef langcode As String,
                                           ByRef SingularCurrency As String, ByRef PluralCurrency As String, ByRef SingularCents As String,
                                           ByRef PluralCents As String, ByRef GenderCurrency As ConvertNumToWords.Gender, ByRef GenderCent As ConvertNumToWords.Gender,
                                           ByRef SyntaxType As Integer) As String
        Dim x As String, y() As String
        ' Skips the ten-character "NUM2WORDS(" prefix by position only; the prefix text itself is
        ' not checked here.
        x = Mid(GivenString, 11)
        If x = "" Then
            GetNumToWordsSettings = "Wrong Syntax in NUM2WORDS statement!"
            Exit Function
        End If
        ' Drops the last character, taken as the closing parenthesis, then splits on commas, so
        ' "AMOUNT,FR,euro,euros,cent,cents,M,F)" gives 8 parts. An argument therefore cannot
        ' contain a comma.
        y = Split(Left(x, Strings.Len(x) - 1), ",")
        ' Only 1, 2, 6 or 8 arguments are accepted; 3 to 5 or 7 are rejected.
        If ((y.Length <> 1) And (y.Length <> 2) And (y.Length <> 6) And (y.Length <> 8)) Then
            GetNumToWordsSettings = "Wrong Syntax in NUM2WORDS statement!"
            Exit Function
        End If

        If y.Length >= 1 Then
            NameOfField = y(0)
            If y.Length = 1 Then
                SyntaxType = 0
                GetNumToWordsSettings = ""
                Exit Function
            End If
        End If

        If y.Length >= 2 Then
            langcode = y(1)
            If y.Length = 2 Then
                SyntaxType = 1
                GetNumToWordsSettings = ""
                Exit Function
            End If
        End If

        If y.Length >= 6 Then
            ' These parts keep any spaces written after the commas; only the gender letters below
            ' are trimmed.
            SingularCurrency = y(2)
            PluralCurrency = y(3)
            SingularCents = y(4)
            PluralCents = y(5)
            If y.Length = 6 Then
                SyntaxType = 2
                GetNumToWordsSettings = ""
                Exit Function
            End If
        End If

        If y.Length = 8 Then
            ' Gender letters M, F and N are matched case-insensitively after trimming; any other
            ' letter fails the whole formula.
            Select Case Trim(UCase(y(6)))
                Case "M"
                    GenderCurrency = ConvertNumToWords.Gender.genMasculine
                Case "F"
                    GenderCurrency = ConvertNumToWords.Gender.genFeminine
                Case "N"
                    GenderCurrency = ConvertNumToWords.Gender.genNeuter
                Case Else
                    GetNumToWordsSettings = "Wrong Syntax in NUM2WORDS statement!"
                    Exit Function
            End Select

            Select Case Trim(UCase(y(7)))
                Case "M"
                    GenderCent = ConvertNumToWords.Gender.genMasculine
                Case "F"
                    GenderCent = ConvertNumToWords.Gender.genFeminine
                Case "N"
                    GenderCent = ConvertNumToWords.Gender.genNeuter
                Case Else
                    GetNumToWordsSettings = "Wrong Syntax in NUM2WORDS statement!"
                    Exit Function
            End Select
            SyntaxType = 3
            GetNumToWordsSettings = ""
            Exit Function
        End If

        GetNumToWordsSettings = "Wrong Syntax in NUM2WORDS statement!"

    End Function

End Class
End Namespace
