' Shows a dialog whose first worksheet holds one row per language, so the user can view or edit
' the translations of a multi-language string. EditMultiLanguageString splits the input into
' cells, activates the row of the requested language, shows the dialog modally and, unless the
' form's Canceled flag is set, joins the non-empty rows back into tagged text.
' GetAvailaibleLanguagesList reads the same language table without showing the form, while
' GetUserInterfaceLanguagesList returns a fixed list.
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear
Public Module LocaliseUserSettings
    ''' <summary>
    ''' Row type returned by both list functions; neither function sets IsrightToLeft, so it stays
    ''' False.
    ''' </summary>
    Public Structure AvailaibleLanguages
        Dim LanguageID As String
        Dim LanguageName As String
        Dim IsAvailaible As Boolean
        Dim IsrightToLeft As Boolean
    End Structure

    Public Function EditMultiLanguageString(ByVal MultiLanguageString As String, ByVal Title As String, Optional ByVal LanguageId As String = "") As String
        'Multi Lnaguage string is in the form "{EN}string1 in English{FR} string2 in French"
        'This procdure will display a dilog box to view or add translations for a particular string
        'User canceled cases are marked by "\CANCELED\"
        Dim dlgFrm As New LocalizeUserStrings
        Dim MySheet As IWorksheet = dlgFrm.WorkbookView1.ActiveWorkbook.Worksheets(0)
        Dim Vals As IValues = CType(MySheet, IValues)

        Dim SelectedLanguage As String
        Dim StringLanguage As String
        Dim SubStr() As String

        Dim MyRange As IRange

        Dim I As Integer, J As Integer, K As Integer

        MySheet.WorkbookSet.BackgroundCalculation = False
        SelectedLanguage = Trim(UCase(LanguageId))

        '**********************
        'Conversion tables
        '**********************
        Vals.SetText(0, 0, My.Resources.MultiLanguage_Language)
        Vals.SetText(0, 1, My.Resources.MultiLanguage_Code)
        Vals.SetText(1, 0, My.Resources.Multilanguage_NotDefined)
        If Trim(Title) = "" Then
            Vals.SetText(0, 2, My.Resources.Text)
        Else
            Vals.SetText(0, 2, Trim(Title))
        End If

        ' Example: "Hello{FR}Bonjour" splits into "Hello" and "FR}Bonjour"; the first piece has no
        ' "}" and goes to row 1 as untagged text, and in the second J is 3, so the code is "FR"
        ' and the text starts at character 4.
        SubStr = Split(MultiLanguageString, "{")
        If IsNothing(SubStr) Then
            Vals.SetText(1, 2, Trim(MultiLanguageString))
        Else
            For I = 0 To SubStr.Length - 1
                J = InStr(SubStr(I), "}")
                ' A piece without "}" is kept only when it is the leading part; later pieces
                ' lacking "}" are dropped.
                If J = 0 Then
                    If I = 0 Then
                        Vals.SetText(1, 2, Trim(SubStr(I)))
                    End If
                Else
                    StringLanguage = Trim(UCase(Microsoft.VisualBasic.Left(SubStr(I), J - 1)))
                    ' Language codes sit in column 1 of rows 2 to 175; a code not found there is
                    ' dropped, and a repeated code overwrites the earlier text in its row.
                    For K = 2 To 176 - 1
                        If Vals(K, 1).Text = StringLanguage Then
                            Vals.SetText(K, 2, Trim(Mid(SubStr(I) + " ", J + 1)))
                            Exit For
                        End If
                    Next K
                End If
            Next I
        End If
        MyRange = MySheet.Cells
        ' With no language given, the first row from 1 down that has text is activated; if all are
        ' empty, nothing is activated.
        If SelectedLanguage = "" Then
            For I = 1 To 176 - 1
                If MyRange(I, 2).Text <> "" Then
                    MyRange(I, 2).Activate()
                    Exit For
                End If
            Next I
        Else
            Dim Found As Boolean = False
            For I = 1 To 176 - 1
                If MyRange(I, 1).Text = SelectedLanguage Then
                    MyRange(I, 2).Activate()
                    Found = True
                    Exit For
                End If
            Next I
            ' An unknown language falls back to row 1, the untagged text.
            If Not Found Then
                MyRange(1, 2).Activate()
            End If
        End If
        dlgFrm.ShowDialog()
        ' The marker string lets callers tell a cancel apart from a string the user emptied.
        If dlgFrm.Canceled Then
            EditMultiLanguageString = "\CANCELED\"
            dlgFrm.Dispose()
            Exit Function
        End If
        'Collect results
        MultiLanguageString = ""
        If Trim(MyRange(1, 2).Text) <> "" Then
            MultiLanguageString = Trim(MyRange(1, 2).Text)
        End If
        For I = 2 To 176 - 1
            If Trim(MyRange(I, 2).Text) <> "" Then
                MultiLanguageString = MultiLanguageString & "{" & UCase(MyRange(I, 1).Text) & "}" & Trim(MyRange(I, 2).Text)
            End If
        Next I
        dlgFrm.Dispose()
        EditMultiLanguageString = MultiLanguageString
    End Function

    ''' <summary>
    ''' Builds the dialog only to read its table and disposes it unshown; rows 2 to 175 map to
    ''' indexes 0 to 173, giving 174 entries, all marked available.
    ''' </summary>
    Public Function GetAvailaibleLanguagesList() As AvailaibleLanguages()
        Dim dlgFrm As New LocalizeUserStrings
        Dim Vals As IValues = CType(dlgFrm.WorkbookView1.ActiveWorkbook.Worksheets(0), IValues)
        Dim RetVal(173) As AvailaibleLanguages
        For I As Integer = 2 To 176 - 1
            RetVal(I - 2).LanguageID = Trim(UCase(Vals(I, 1).Text))
            RetVal(I - 2).LanguageName = Trim(Vals(I, 0).Text)
            RetVal(I - 2).IsAvailaible = True
        Next I
        dlgFrm.Dispose()
        Return RetVal
    End Function

    ''' <summary>
    ''' Eight fixed entries in English-name order; only English, French, German and Spanish are
    ''' flagged available.
    ''' </summary>
    Public Function GetUserInterfaceLanguagesList() As AvailaibleLanguages()
        Dim RetVal(7) As AvailaibleLanguages
        RetVal(0).LanguageID = "ZH"
        RetVal(0).LanguageName = "Chinese"
        RetVal(0).IsAvailaible = False

        RetVal(1).LanguageID = "NL"
        RetVal(1).LanguageName = "Dutch"
        RetVal(1).IsAvailaible = False

        RetVal(2).LanguageID = "EN"
        RetVal(2).LanguageName = "English"
        RetVal(2).IsAvailaible = True

        RetVal(3).LanguageID = "FR"
        RetVal(3).LanguageName = "French"
        RetVal(3).IsAvailaible = True

        RetVal(4).LanguageID = "DE"
        RetVal(4).LanguageName = "German"
        RetVal(4).IsAvailaible = True

        RetVal(5).LanguageID = "IT"
        RetVal(5).LanguageName = "Italian"
        RetVal(5).IsAvailaible = False

        RetVal(6).LanguageID = "PT"
        RetVal(6).LanguageName = "Portuguese"
        RetVal(6).IsAvailaible = False

        RetVal(7).LanguageID = "ES"
        RetVal(7).LanguageName = "Spanish"
        RetVal(7).IsAvailaible = True

        Return RetVal
    End Function
End Module
