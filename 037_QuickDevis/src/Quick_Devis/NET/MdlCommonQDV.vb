' Shared helpers for the estimate screens, gathered in one module so any form can call them
' without an instance. They cover item-index levels, Roman numeral conversion, numbering-pattern
' strings, spreadsheet column lookup and resource-based translation of tags and alignments. They
' also insert groups of sets through a follow-up dialog and run SQLite updates on an estimate's
' column-formatting tables. Errors and message boxes are forwarded to outside utilities. The only
' module-wide state is the main form reference and a stopwatch, which any caller may set or read.
Imports System.Data.SQLite
Imports LorsaTro.Common
Imports SpreadsheetGear
Imports System.Text

Namespace Quick_Devis.NET
Module MdlCommonQDV

    Friend Mainform As Elegant.Ui.MainForm
    ''' <summary>
    ''' Footer texts come from the resource file each time they are read, so they follow whatever
    ''' resources are in effect.
    ''' </summary>
    Friend ReadOnly Property LeftFooter As String
        Get
            Return My.Resources.Resources.QDVVersion7
        End Get
    End Property
    Friend ReadOnly Property CenterFooter As String
        Get
            Return My.Resources.Resources.Print_FooterCenter
        End Get
    End Property
    Friend ReadOnly Property Rightfooter As String
        Get
            Return My.Resources.Resources.Print_FooterRight
        End Get
    End Property


    Friend stopWatch As Stopwatch

    ''' <summary>
    ''' Forwards to the shared utility; informUser defaults to True, so callers pass False to log
    ''' without showing anything.
    ''' </summary>
    Friend Sub MyError(ex As Exception, Optional informUser As Boolean = True)
        MelneRia.Utility.MyError(ex, informUser)
    End Sub

    ''' <summary>
    ''' The index is read as three-character groups, and the first "000" group marks where the index
    ''' ends. Appending "000" means an index that fills only whole groups still ends in a zero
    ''' group.
    ''' </summary>
    Friend Function GetLevel(ByVal PassedIndex As String) As Integer

        'retrieve level for an index of an item
        Dim ReturnValue As Integer = -1
        For intCpt As Integer = 1 To 25 Step 3
            ' Example: "001002" becomes "001002000"; the groups at 1 and 4 are non-zero and the
            ' group at 7 is "000", giving (7-1)/3-1 = 1. An index starting with "000" gives -1,
            ' and -1 is also kept when none of the nine groups is "000".
            If Mid(PassedIndex & "000", intCpt, 3) = "000" Then
                ReturnValue = CInt((intCpt - 1) / 3 - 1)
                Exit For
            End If
        Next
        Return ReturnValue
    End Function
    Friend Function NotNull(ByVal ExpectedStringData As Object) As String

        NotNull = ""

        ' DBNull becomes an empty string; any other value is converted implicitly to String.
        If Not IsDBNull(ExpectedStringData) Then
            NotNull = ExpectedStringData
        End If

    End Function
    ''' <summary>
    ''' Greedy conversion: each pass appends the largest symbol that still fits and subtracts its
    ''' value. Example 1994 becomes M, CM, XC, IV, giving "MCMXCIV". Negative input skips the loop
    ''' and returns an empty string.
    ''' </summary>
    Friend Function DecimalToRoman(ByVal Value As Integer) As String

        Dim Symbols() As String = {"M", "CM", "D", "CD", "C", "XC", "L", "XL", "X", "IX", "V", "IV", "I"}
        Dim Decimals() As Integer = {1000, 900, 500, 400, 100, 90, 50, 40, 10, 9, 5, 4, 1}
        Dim i As Integer, c As Integer
        Dim ReturnValue As String = ""
        If Value = 0 Then
            ' The integer 0 is converted implicitly, so zero yields the text "0" rather than an
            ' empty string.
            DecimalToRoman = 0
        Else
            c = Value
            While c > 0
                For i = 0 To 12 ' 13 Numbers
                    If c \ Decimals(i) >= 1 Then
                        ReturnValue = ReturnValue & Symbols(i)
                        c -= Decimals(i)
                        Exit For
                    End If
                Next
            End While
            DecimalToRoman = ReturnValue
        End If
    End Function
    Friend Function RomanToDecimal(ByVal valeur As String) As Integer

        If valeur Is Nothing OrElse valeur.Length < 1 Then Return 0

        Dim ValueOfLetter As Integer
        Dim i As Integer = valeur.Length - 1
        Dim DeductionApplied As Integer = 0
        ValueOfLetter = 0

        While i >= 0
            DeductionApplied = 0
            ' Letter Value
            Select Case valeur.Substring(i, 1)
                Case "I"
                    ValueOfLetter = 1
                Case "V"
                    ValueOfLetter = 5
                    If i > 0 AndAlso valeur.Substring(i - 1, 1) = "I" Then
                        ' # I before V gives 1 less
                        DeductionApplied = 1
                    End If
                Case "X"
                    ValueOfLetter = 10
                    If i > 0 AndAlso valeur.Substring(i - 1, 1) = "I" Then
                        ' # I before X gives 1 less
                        DeductionApplied = 1
                    End If
                Case "L"
                    ValueOfLetter = 50
                    If i > 0 AndAlso valeur.Substring(i - 1, 1) = "X" Then
                        ' # X before L gives 10 less
                        DeductionApplied = 10
                    End If
                Case "C"
                    ValueOfLetter = 100
                    If i > 0 AndAlso valeur.Substring(i - 1, 1) = "X" Then
                        ' # X before C gives 10 less
                        DeductionApplied = 10
                    End If
                Case "D"
                    ValueOfLetter = 500
                    If i > 0 AndAlso valeur.Substring(i - 1, 1) = "C" Then
                        ' # C before D gives 100 less
                        DeductionApplied = 100
                    End If
                Case "M"
                    ValueOfLetter = 1000
                    If i > 0 AndAlso valeur.Substring(i - 1, 1) = "C" Then
                        ' # C before M gives 100 less
                        DeductionApplied = 100
                    End If
                ' Any other character, including lowercase letters, makes the whole result 0.
                Case Else
                    Return 0
            End Select

            RomanToDecimal += ValueOfLetter
            ' DeductionApplied is an Integer tested as a Boolean, so any nonzero deduction counts
            ' as true.
            If DeductionApplied Then
                ' Subtract the value of the preceding letter
                RomanToDecimal -= DeductionApplied
                ' Skip the preceding letter because it has been accounted for
                i -= 1
            End If
            i -= 1
        End While
    End Function



    ''' <summary>
    ''' Builds a seven-level pattern string, levels 0 to 6, with two characters per level: a
    ''' separator, then "1", "A" or "a". The NumberingArray must hold at least seven entries.
    ''' Example: all numeric with default separators gives ".1.1.1.1.1.1.1".
    ''' </summary>
    Friend Function NumberingArray2String(ByVal NumberingArray As QDAPI.NumberingRules) As String

        Dim intCpt As Integer = 0, ReturnValue As String = "", CurrentSeparator As String = ""

        Do
            'Separators First
            CurrentSeparator = Trim(NumberingArray.NumberingArray(intCpt).Separator)
            ' A blank separator falls back to "."; a longer one keeps only its first character.
            If Len(CurrentSeparator) < 1 Then
                CurrentSeparator = "."
            ElseIf Len(CurrentSeparator) > 1 Then
                CurrentSeparator = Left(CurrentSeparator, 1)
            End If
            'not forbidden characters
            Select Case CurrentSeparator
                ' Only these characters pass through unchanged; anything else is replaced by ".".
                Case ".", "-", ",", "/", "\", "_", "|", "~", "*"

                Case Else
                    CurrentSeparator = "."
            End Select

            ReturnValue &= CurrentSeparator

            'Then data
            If Not NumberingArray.NumberingArray(intCpt).Alphanumeric Then
                ReturnValue &= "1"
            ElseIf Not NumberingArray.NumberingArray(intCpt).LowerCasing Then
                ReturnValue &= "A"
            Else
                ReturnValue &= "a"
            End If

            intCpt += 1
        Loop Until intCpt > 6
        NumberingArray2String = ReturnValue

    End Function
    ''' <summary>
    ''' Compares the trimmed, uppercased input with the utility's letters for columns 1 to 256 and
    ''' returns the zero-based index of the first match. No match returns -1.
    ''' </summary>
    Friend Function GetSpreasheetCol(ByVal StringColumn As String) As Integer

        GetSpreasheetCol = -1
        For intCpt As Integer = 1 To 256
            If MelneRia.Utility.GetSpreadsheetLetters(intCpt) =
                Trim(UCase(StringColumn)) Then
                GetSpreasheetCol = intCpt - 1
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Looks up "Tag_" plus the tag in the current resource culture; a missing key gives an empty
    ''' string instead of Nothing.
    ''' </summary>
    Friend Function TranslateTags(tag As String) As String
        Dim Retvalue As String = My.Resources.Resources.ResourceManager.GetString("Tag_" & tag, My.Resources.Resources.Culture)
        If Retvalue Is Nothing Then
            TranslateTags = ""
        Else
            TranslateTags = Retvalue
        End If

    End Function

    ''' <summary>
    ''' Same lookup with the "Alignment_" prefix, also returning an empty string when the key is
    ''' missing.
    ''' </summary>
    Friend Function TranslateAlign(align As String) As String
        Dim Retvalue As String = My.Resources.Resources.ResourceManager.GetString("Alignment_" & align, My.Resources.Resources.Culture)
        If Retvalue Is Nothing Then
            TranslateAlign = ""
        Else
            TranslateAlign = Retvalue
        End If
    End Function
    ''' <summary>
    ''' Returns the level value left in Retvalue by the header lookup. LineNrHeader receives the
    ''' header row in every case.
    ''' </summary>
    Friend Function GetLevelFillTreeQuantities(ByVal taskindex As String,
                                      ByVal linenr As Integer,
                                      ByVal estimate As QDAPI.Estimate,
                                      ByVal Overwrite As Boolean,
                                      Optional ByRef LineNrHeader As Integer = 0) As Integer
        Dim Retvalue As Integer = 0
        Dim OtherValue As Integer
        LineNrHeader = estimate.GetMainHeaderRowOfSet(taskindex, linenr, Retvalue, OtherValue, -1)
        ' The result is 0 when no header is found. It is also 0 when the header sits at or after
        ' linenr, unless Overwrite is set.
        If LineNrHeader < 0 OrElse (LineNrHeader >= linenr AndAlso Not Overwrite) Then
            GetLevelFillTreeQuantities = 0
        Else
            GetLevelFillTreeQuantities = Retvalue
        End If
    End Function
    ''' <summary>
    ''' Keeps only entries whose key ends with "_" plus setid and removes that text from the key.
    ''' Example: "Price_3" with setid "3" becomes "Price". Nothing input gives an empty dictionary.
    ''' </summary>
    Private Function FilterTransferFields(ByVal TransferIn As Dictionary(Of String, Object), ByVal setid As String) As Dictionary(Of String, Object)

        FilterTransferFields = New Dictionary(Of String, Object)

        If TransferIn Is Nothing Then Exit Function

        For Each key As String In TransferIn.Keys
            If key.EndsWith("_" & setid) Then FilterTransferFields.Add(key.Replace("_" & setid, ""), TransferIn(key))
        Next

    End Function

    ''' <summary>
    ''' Returns the next line number after the inserted groups, or -1 if the dialog was canceled.
    ''' </summary>
    Friend Function CreateGroup( _
                  ByVal Groupimage As QDAPI.ArticleDatabase.ArticlesImage, _
                  ByVal taskindex As String, _
                  ByVal linenr As Integer, _
                  ByVal frmEstimate As frmEstimate,
                  ByVal depth As Integer,
                  Optional ByRef FieldsFirstSet As Dictionary(Of String, Object) = Nothing,
                  Optional ByRef FirstSetInsertedAsSet As Boolean = True,
                  Optional ByVal ForUpdateSets As Boolean = False) As Integer

        Dim frm = New frmInsertSetFollowUp(Groupimage, taskindex, linenr, frmEstimate, depth)
        ' Set updates run the insertion directly without showing the dialog; otherwise the user
        ' drives it modally.
        If ForUpdateSets Then
            frm.DoInsertionOfSets()
        Else
            frm.ShowDialog()
        End If
        ' On cancel the ByRef outputs are left as the caller passed them.
        If frm.Canceled Then
            CreateGroup = -1
        Else
            CreateGroup = frm.NextLineNr
            FieldsFirstSet = frm.FieldsOfFirstSet
            FirstSetInsertedAsSet = frm.FirstSetInsertedAsSet
        End If
        ' Results are read before Dispose, because the form's properties are not used after it.
        frm.Dispose()

        ' After an interactive insertion, kinds and currencies are checked and any missing ones
        ' are shown to the user. This check runs even when the dialog was canceled.
        If Not ForUpdateSets Then
            Dim MissingList = frmEstimate.MatchingEstimate.CheckKindIDsAndCurrencies(True, taskindex, QDAPI.Estimate.CheckKinds.AsAdded, Nothing, Nothing)
            frmEstimate.EstimateCalc.ShowMissingList(MissingList, frmEstimate.MatchingEstimate, Nothing)
        End If

    End Function

    ''' <summary>
    ''' The command returned is the one created by the estimate's own connection.
    ''' </summary>
    Private Function GetNewCommand(ByVal estimate As QDAPI.Estimate) As SQLiteCommand
        GetNewCommand = New SQLiteCommand
        GetNewCommand = estimate.EstimateConnection.CreateCommand()

    End Function
    ''' <summary>
    ''' Reuses the caller's command, so any parameters already on it stay bound. Returns the
    ''' affected-row count from ExecuteNonQuery.
    ''' </summary>
    Friend Function SQLiteExecNonQuery(ByVal SQLstring As String, ByRef Command As SQLiteCommand) As Integer

        Command.CommandText = SQLstring
        Return Command.ExecuteNonQuery()

    End Function


    ''' <summary>
    ''' Moves every shared column whose TreeStructure is not 2 to the end of both views, in
    ''' ShownFieldName order. Example: maxima 10 and 7 with two shared columns give positions 11 and
    ''' 12 in view 0, and 8 and 9 in view 1.
    ''' </summary>
    Friend Sub MakeSharingColsVisible(estimate As QDAPI.Estimate)

        Dim strSQL As String

        Dim SqLitecmd As New SQLiteCommand("Select Max(PositionOfField) from MinColsFormatting Where ViewedWhere = 0", estimate.EstimateConnection), MaxPosition As Integer,
            MaxPositionTreel5 As Integer, SqlAdapt As SQLiteDataAdapter, DT As DataTable
        MaxPosition = SqLitecmd.ExecuteScalar
        SqLitecmd.CommandText = "Select Max(PositionOfField) from MinColsFormatting Where ViewedWhere = 1"
        MaxPositionTreel5 = SqLitecmd.ExecuteScalar()
        SqLitecmd.CommandText = "Select ColumnID From Mincolsdefinition Where SharedField = 1 And TreeStructure <> 2 order by ShownFieldName"
        SqlAdapt = New SQLiteDataAdapter(SqLitecmd)
        DT = New DataTable()
        SqlAdapt.Fill(DT)
        For Each DTRow As DataRow In DT.Rows
            MaxPosition += 1
            MaxPositionTreel5 += 1
            ' Parameters are cleared on each row so the reused command carries only this row's
            ' @ColumnID.
            SqLitecmd.Parameters.Clear()
            SqLitecmd.Parameters.AddWithValue("@ColumnID", DTRow(0))
            'l3 et 4
            strSQL = "Update MinColsFormatting set PositionOfField = " & MaxPosition & " Where ColumnID = @ColumnID AND ViewedWhere = 0"
            SqLitecmd.CommandText = strSQL
            SqLitecmd.ExecuteNonQuery()
            'l5
            strSQL = "Update MinColsFormatting set PositionOfField = " & MaxPositionTreel5 & " Where ColumnID = @ColumnID AND ViewedWhere = 1"
            SqLitecmd.CommandText = strSQL
            SqLitecmd.ExecuteNonQuery()
        Next

    End Sub

    ''' <summary>
    ''' Inside this namespace this function takes the place of the standard MsgBox and forwards
    ''' every argument to the API helper, including the result to use when running silently.
    ''' </summary>
    Public Function MsgBox(BodyMessage As String, Optional Style As MsgBoxStyle = MsgBoxStyle.Exclamation, Optional Title As String = "", Optional ReturnResultWhenSilent As MsgBoxResult = CType(0, MsgBoxResult)) As MsgBoxResult
        Return QDAPI.Common.MyMsgBoxForAPI(BodyMessage, Style, Title, ReturnResultWhenSilent)
    End Function

End Module
End Namespace
