' Worksheet functions registered with SpreadsheetGear for estimates, plus a helper that spells
' amounts in words. Every function derives from QDVFunction, whose sealed Evaluate is the single
' entry point: it calls the subclass's Compute, converts the returned object into the cell result
' by its type, and turns any exception into a #VALUE! error. Arguments are read through Arg,
' ArgText and ArgBool, which fall back to a default for absent or empty arguments. Several
' functions read data of the Estimate they were built with, for its current progress statement.
' ConvertNumToWords reuses the English and French spellers of Num2Words.
Imports System.Data
Imports SpreadsheetGear
Imports SpreadsheetGear.CustomFunctions

Namespace QDAPI

    ''' <summary>The common part of the worksheet functions of the program (arguments read as objects, the result written by its type).</summary>
    Public MustInherit Class QDVFunction
        Inherits CustomFunctions.Function

        ''' <summary>
        ''' The result type is Variant, so one function can return a number, text, a logical or an
        ''' empty cell, as SetResult chooses.
        ''' </summary>
        Protected Sub New(name As String, volatility As Volatility)
            MyBase.New(name, volatility, CustomFunctions.ValueType.Variant)
        End Sub

        ''' <summary>
        ''' Returns the default both when the argument was not passed at all (index past Count) and
        ''' when it refers to an empty cell. Numbers come back as Double, logicals as Boolean and
        ''' text as String; anything else, such as an error value, goes through GetValue.
        ''' </summary>
        Protected Shared Function Arg(arguments As IArguments, index As Integer, Optional defaultValue As Object = Nothing) As Object
            If index >= arguments.Count Then Return defaultValue
            Select Case arguments.GetValueType(index)
                Case CustomFunctions.ValueType.Empty : Return defaultValue
                Case CustomFunctions.ValueType.Number : Return arguments.GetNumber(index)
                Case CustomFunctions.ValueType.Logical : Return arguments.GetLogical(index)
                Case CustomFunctions.ValueType.Text : Return arguments.GetText(index)
                Case Else : Return arguments.GetValue(index)
            End Select
        End Function

        ''' <summary>
        ''' Numbers are turned into text with the current culture, so 1.5 reads as "1,5" under a
        ''' French culture. The result is Nothing only if the caller passes Nothing as the default.
        ''' </summary>
        Protected Shared Function ArgText(arguments As IArguments, index As Integer, Optional defaultValue As String = "") As String
            Dim v = Arg(arguments, index, defaultValue)
            Return If(v Is Nothing, defaultValue, Convert.ToString(v, Globalization.CultureInfo.CurrentCulture))
        End Function

        ''' <summary>
        ''' Accepts Booleans, numbers (any non-zero is True, so 0 is False and 2 is True) and text.
        ''' "true", "vrai", "x" and "y" are True in any case and with spaces trimmed. "false" and
        ''' "faux" are always False, a blank text gives the default, and any other text also gives
        ''' the default.
        ''' </summary>
        Protected Shared Function ArgBool(arguments As IArguments, index As Integer, defaultValue As Boolean) As Boolean
            Dim v = Arg(arguments, index, defaultValue)
            If TypeOf v Is Boolean Then Return CBool(v)
            If IsNumeric(v) Then Return CDbl(v) <> 0
            Dim t = If(v, "").ToString().Trim().ToLowerInvariant()
            If t = "true" OrElse t = "vrai" OrElse t = "x" OrElse t = "y" Then Return True
            ' For t = "" this returns the default; for "false" or "faux" the second operand is
            ' False, so the result is False whatever the default.
            If t = "false" OrElse t = "faux" OrElse t = "" Then Return defaultValue AndAlso t = ""
            Return defaultValue
        End Function

        ''' <summary>
        ''' Nothing and DBNull clear the cell. Dates become OLE Automation serial numbers, so a Date
        ''' shows as a number that the cell's format must display as a date. The String test comes
        ''' before IsNumeric, so numeric-looking text such as "12" stays text. Any other object is
        ''' written as its ToString.
        ''' </summary>
        Protected Shared Sub SetResult(result As IValue, value As Object)
            If value Is Nothing OrElse IsDBNull(value) Then
                result.SetEmpty()
            ElseIf TypeOf value Is Boolean Then
                result.Logical = CBool(value)
            ElseIf TypeOf value Is Date Then
                result.Number = CDate(value).ToOADate()
            ElseIf TypeOf value Is String Then
                result.Text = CStr(value)
            ElseIf IsNumeric(value) Then
                result.Number = CDbl(value)
            Else
                result.Text = value.ToString()
            End If
        End Sub

        ''' <summary>
        ''' Sealed so every subclass gets the same conversion and error handling. Any exception
        ''' thrown by Compute, including a failed CDbl or CInt on a bad argument, ends as #VALUE!
        ''' rather than propagating into the calculation engine.
        ''' </summary>
        Public NotOverridable Overrides Sub Evaluate(arguments As IArguments, result As IValue)
            Try
                SetResult(result, Compute(arguments))
            Catch ex As Exception
                result.Error = ValueError.Value
            End Try
        End Sub

        ''' <summary>
        ''' Returns the raw value of the function; Nothing gives an empty cell.
        ''' </summary>
        Protected MustOverride Function Compute(arguments As IArguments) As Object

    End Class

    ''' <summary>
    ''' MULTILANG(language; "default"; "{FR}texte"; ...): the text in the language given (a name such as
    ''' SYS_LANG_REPORT holding the code) among the texts that follow (the default text when that
    ''' language has none, else English, else the first). MULTILANG(text) alone gives a multi-language
    ''' text in the language of the user.
    ''' </summary>
    Public Class MultiLang
        Inherits QDVFunction
        Private ReadOnly _API As Common
        Public Sub New(ByVal API As Common)
            MyBase.New("MULTILANG", Volatility.Invariant)
            _API = API
        End Sub
        Protected Overrides Function Compute(arguments As IArguments) As Object
            ' With a single argument, that argument is the multi-language text itself and the
            ' user's current language is used. No fallback is applied in this case.
            If arguments.Count < 2 Then Return LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(ArgText(arguments, 0), LocaliseUserSettingsAPI.CurrentLanguage, False)
            ' A missing or empty first argument falls back to the current language.
            Dim language = ArgText(arguments, 0, LocaliseUserSettingsAPI.CurrentLanguage).Trim()
            Dim texts As String = ""
            ' All texts after the language are concatenated in order, so each may hold one or more
            ' language-tagged parts.
            For i As Integer = 1 To arguments.Count - 1
                texts &= ArgText(arguments, i)
            Next
            Dim result = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(texts, language, False)
            ' A second lookup in English is tried when the requested language gave an empty
            ' string.
            If result = "" Then result = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(texts, "EN", False)
            ' The last resort is the text of the first tag. For "{FR}bonjour{EN}hello", close is 3
            ' and nextOpen is 11, so Substring(4, 7) gives "bonjour". With a single tag,
            ' everything after its "}" is returned. Texts that do not start with "{" stay empty.
            If result = "" AndAlso texts.StartsWith("{") Then
                Dim close = texts.IndexOf("}"c), nextOpen = texts.IndexOf("{"c, Math.Max(close, 0))
                If close > 0 Then result = If(nextOpen < 0, texts.Substring(close + 1), texts.Substring(close + 1, nextOpen - close - 1))
            End If
            Return result
        End Function
    End Class

    ''' <summary>NUM2WORDS(number [, language]): a number written in words (English, or French with "FR").</summary>
    Public Class Num2Words
        Inherits QDVFunction
        Private ReadOnly _API As Common
        Public Sub New(ByVal API As Common)
            MyBase.New("NUM2WORDS", Volatility.Invariant)
            _API = API
        End Sub

        ''' <summary>
        ''' Indexed directly by the value, so the unit tables must hold exactly 0 to 19.
        ''' </summary>
        Private Shared ReadOnly EnUnits As String() = {"zero", "one", "two", "three", "four", "five", "six", "seven", "eight", "nine", "ten", "eleven", "twelve", "thirteen", "fourteen", "fifteen", "sixteen", "seventeen", "eighteen", "nineteen"}
        ''' <summary>
        ''' Indexed by the tens digit; entries 0 and 1 are never read because values below 20 use
        ''' the unit table.
        ''' </summary>
        Private Shared ReadOnly EnTens As String() = {"", "", "twenty", "thirty", "forty", "fifty", "sixty", "seventy", "eighty", "ninety"}
        Private Shared ReadOnly FrUnits As String() = {"zéro", "un", "deux", "trois", "quatre", "cinq", "six", "sept", "huit", "neuf", "dix", "onze", "douze", "treize", "quatorze", "quinze", "seize", "dix-sept", "dix-huit", "dix-neuf"}
        ''' <summary>
        ''' Entries 7 and 9 repeat 6 and 8 because French builds 70-79 and 90-99 as sixty or eighty
        ''' plus ten to nineteen (see French).
        ''' </summary>
        Private Shared ReadOnly FrTens As String() = {"", "", "vingt", "trente", "quarante", "cinquante", "soixante", "soixante", "quatre-vingt", "quatre-vingt"}

        ''' <summary>
        ''' Recursive: 1234 is above 1000, so it gives English(1) &amp; " thousand " &amp;
        ''' English(234), which is "one thousand two hundred and thirty-four". The scales are tried
        ''' from trillion down, so the quotient is always below 1000 except above a trillion, where
        ''' 10^15 reads "one thousand trillion".
        ''' </summary>
        Public Shared Function English(n As Long) As String
            If n < 0 Then Return "minus " & English(-n)
            If n < 20 Then Return EnUnits(CInt(n))
            If n < 100 Then Return EnTens(CInt(n \ 10)) & If(n Mod 10 > 0, "-" & EnUnits(CInt(n Mod 10)), "")
            If n < 1000 Then Return EnUnits(CInt(n \ 100)) & " hundred" & If(n Mod 100 > 0, " and " & English(n Mod 100), "")
            For Each kvp In {New KeyValuePair(Of Long, String)(1000000000000L, "trillion"), New KeyValuePair(Of Long, String)(1000000000L, "billion"),
                             New KeyValuePair(Of Long, String)(1000000L, "million"), New KeyValuePair(Of Long, String)(1000L, "thousand")}
                If n >= kvp.Key Then Return English(n \ kvp.Key) & " " & kvp.Value & If(n Mod kvp.Key > 0, " " & English(n Mod kvp.Key), "")
            Next
            Return n.ToString()
        End Function

        ''' <summary>
        ''' Follows the French rules for "et", the hyphens and the plural of "cent" and "vingt". For
        ''' example, 71 is "soixante et onze", 80 is "quatre-vingts", 81 is "quatre-vingt-un" and
        ''' 200 is "deux cents", while 250 is "deux cent cinquante".
        ''' </summary>
        Public Shared Function French(n As Long) As String
            If n < 0 Then Return "moins " & French(-n)
            If n < 20 Then Return FrUnits(CInt(n))
            If n < 100 Then
                Dim t = CInt(n \ 10), u = CInt(n Mod 10)
                ' For 70-79 and 90-99 the unit is taken from 10+u, so 70 is "soixante-dix" and 92
                ' is "quatre-vingt-douze". Only 71 takes "et".
                If t = 7 OrElse t = 9 Then Return FrTens(t) & If(t = 7 AndAlso u = 1, " et ", "-") & FrUnits(10 + u)
                ' Only the round eighty takes an "s", as in "quatre-vingts".
                If u = 0 Then Return FrTens(t) & If(t = 8, "s", "")
                Return FrTens(t) & If(u = 1 AndAlso t < 8, " et ", "-") & FrUnits(u)
            End If
            If n < 1000 Then
                Dim h = CInt(n \ 100), r = n Mod 100
                ' A hundred alone is "cent" without "un". "cents" takes its "s" only when nothing
                ' follows: 300 is "trois cents" but 301 is "trois cent un".
                Return If(h = 1, "cent", FrUnits(h) & " cent" & If(r = 0, "s", "")) & If(r > 0, " " & French(r), "")
            End If
            If n < 1000000 Then
                Dim k = n \ 1000, r = n Mod 1000
                ' "mille" never takes an "s" and has no "un" before it: 1000 is "mille" and 2000
                ' is "deux mille".
                Return If(k = 1, "mille", French(k) & " mille") & If(r > 0, " " & French(r), "")
            End If
            If n < 1000000000 Then
                Dim m = n \ 1000000, r = n Mod 1000000
                ' million and milliard are nouns, so they take an "s" above one: 2000000 is "deux
                ' millions".
                Return French(m) & " million" & If(m > 1, "s", "") & If(r > 0, " " & French(r), "")
            End If
            Dim b = n \ 1000000000, rest = n Mod 1000000000
            Return French(b) & " milliard" & If(b > 1, "s", "") & If(rest > 0, " " & French(rest), "")
        End Function

        ''' <summary>
        ''' Truncates toward zero and spells the first two decimals as a second number. For 12.5,
        ''' whole is 12 and cents is 50, giving "twelve point fifty". For -3.25 the whole part is
        ''' negative and gives "minus three point twenty-five". Any language starting with "FR"
        ''' selects French.
        ''' </summary>
        Protected Overrides Function Compute(arguments As IArguments) As Object
            Dim number = CDbl(Arg(arguments, 0, 0.0))
            Dim language = ArgText(arguments, 1, LocaliseUserSettingsAPI.CurrentLanguage).ToUpperInvariant()
            Dim whole = CLng(Math.Truncate(number))
            ' Both parts use absolute values so the cents are never negative; the sign is carried
            ' only by whole.
            Dim cents = CInt(Math.Round((Math.Abs(number) - Math.Abs(whole)) * 100))
            Dim words = If(language.StartsWith("FR"), French(whole), English(whole))
            If cents > 0 Then words &= If(language.StartsWith("FR"), " virgule ", " point ") & If(language.StartsWith("FR"), French(cents), English(cents))
            Return words
        End Function
    End Class

    ''' <summary>
    ''' Amounts written in words with their currency and cents (NUM2WORDS of the Word documents):
    ''' English, or French for a language code starting with "FR". With no currency the cents follow
    ''' "point" / "virgule" as in the NUM2WORDS function of the workbooks.
    ''' </summary>
    Public Class ConvertNumToWords

        ''' <summary>
        ''' Only the feminine value changes the text; the masculine and neuter values are spelled
        ''' the same.
        ''' </summary>
        Public Enum Gender
            genMasculine = 0
            genFeminine = 1
            genNeuter = 2
        End Enum

        ''' <summary>
        ''' Rounds to cents first, then spells the whole part and the cents, each followed by its
        ''' unit name when currencies are given. In French with feminine currency, -21.01 with
        ''' "livres"/"livre" and cents "centimes"/"centime" gives "moins vingt et une livres et un
        ''' centime".
        ''' </summary>
        Public Function NumToText(ByVal Value As Double, ByVal LanguageCode As String, ByVal PluralCurrency As String, ByVal SingularCurrency As String,
                                  ByVal GenderCurrency As Gender, ByVal PluralCents As String, ByVal SingularCents As String, ByVal GenderCents As Gender) As String
            Dim french As Boolean = If(LanguageCode, "").Trim().ToUpperInvariant().StartsWith("FR")
            Dim amount As Double = Math.Round(Math.Abs(Value), 2)
            Dim whole As Long = CLng(Math.Truncate(amount))
            Dim cents As Integer = CInt(Math.Round((amount - whole) * 100))
            ' Rounding can carry the cents to 100 on some values, so they are folded into the
            ' whole part.
            If cents >= 100 Then whole += 1 : cents = 0
            Dim text As String
            ' With no currency names the output matches the NUM2WORDS worksheet function, "point"
            ' or "virgule" followed by the cents.
            If If(SingularCurrency, "") = "" AndAlso If(PluralCurrency, "") = "" Then
                text = Words(whole, french, Gender.genMasculine)
                If cents > 0 Then text &= If(french, " virgule ", " point ") & Words(cents, french, Gender.genMasculine)
            Else
                text = Words(whole, french, GenderCurrency) & " " & UnitName(whole, french, SingularCurrency, PluralCurrency)
                ' The cents are dropped from the text when no cent names are given, even if they
                ' are non-zero.
                If cents > 0 AndAlso (If(SingularCents, "") <> "" OrElse If(PluralCents, "") <> "") Then
                    text &= If(french, " et ", " and ") & Words(cents, french, GenderCents) & " " & UnitName(cents, french, SingularCents, PluralCents)
                End If
            End If
            ' The sign is added only for a non-zero rounded amount, so -0.001 reads "zero" and not
            ' "minus zero".
            If Value < 0 AndAlso (whole > 0 OrElse cents > 0) Then text = If(french, "moins ", "minus ") & text
            Return text
        End Function

        ''' <summary>
        ''' English ignores the gender. In French only a trailing "un" is changed: 21 with a
        ''' feminine noun becomes "vingt et une" and 81 becomes "quatre-vingt-une".
        ''' </summary>
        Private Shared Function Words(ByVal n As Long, ByVal french As Boolean, ByVal gender As Gender) As String
            If Not french Then Return Num2Words.English(n)
            Dim text As String = Num2Words.French(n)
            ' "un" agrees with a feminine noun: une, vingt et une.
            If gender = Gender.genFeminine AndAlso (text = "un" OrElse text.EndsWith(" un") OrElse text.EndsWith("-un")) Then text &= "e"
            Return text
        End Function

        ''' <summary>The singular for one (for zero and one in French), the plural otherwise (the singular when no plural is given).</summary>
        Private Shared Function UnitName(ByVal n As Long, ByVal french As Boolean, ByVal singular As String, ByVal plural As String) As String
            ' French treats 0 and 1 as singular ("zéro euro"), while English uses the singular
            ' only for exactly 1 ("zero dollars").
            Dim isSingular As Boolean = If(french, n < 2, n = 1)
            If isSingular OrElse If(plural, "").Trim() = "" Then Return If(singular, "").Trim()
            Return plural.Trim()
        End Function

    End Class

    ''' <summary>SPREADCASHONROW(amount, curve, period, periods [, first factor, last factor]): the part of an amount spread along a curve that falls in a period (1-based).</summary>
    Public Class SpreadCashOnRow
        Inherits QDVFunction
        Private ReadOnly _Estimate As Estimate
        Public Sub New(ByVal Estimate As Estimate)
            MyBase.New("SPREADCASHONROW", Volatility.Invariant)
            _Estimate = Estimate
        End Sub
        Protected Overrides Function Compute(arguments As IArguments) As Object
            Dim amount = CDbl(Arg(arguments, 0, 0.0))
            ' Periods are 1-based. A period outside 1 to periods gives 0 instead of an index
            ' error, and periods is forced to at least 1.
            Dim period = CInt(Arg(arguments, 2, 1.0))
            Dim periods = Math.Max(1, CInt(Arg(arguments, 3, 1.0)))
            If period < 1 OrElse period > periods Then Return 0.0
            Dim dataRead As Boolean
            ' The first and last factors default to 1 when not given. The values of FillPeriods
            ' are indexed from 0, hence period - 1.
            Dim values = _Estimate.EsClReadCurves.FillPeriods(_Estimate, amount, ArgText(arguments, 1), periods, CDbl(Arg(arguments, 4, 1.0)), CDbl(Arg(arguments, 5, 1.0)), dataRead)
            Return values(period - 1)
        End Function
    End Class

    ''' <summary>CONSOLIDATECASHFLOW(values...): the sum of the numbers given (cells, ranges of the cash flow sheets).</summary>
    Public Class ConsolidateCashFlow
        Inherits QDVFunction
        ''' <summary>
        ''' A shared instance for registration in workbooks that need this function without an
        ''' estimate.
        ''' </summary>
        Public Shared ReadOnly Property ConsolidateCashFlowSingleton As New ConsolidateCashFlow
        Public Sub New()
            MyBase.New("CONSOLIDATECASHFLOW", Volatility.Automatic)
        End Sub
        Protected Overrides Function Compute(arguments As IArguments) As Object
            Dim total As Double = 0
            ' Non-numeric values are skipped rather than raising an error, and empty arguments
            ' count as 0.
            For i = 0 To arguments.Count - 1
                Dim v = Arg(arguments, i, 0.0)
                If v IsNot Nothing AndAlso IsNumeric(v) Then total += CDbl(v)
            Next
            Return total
        End Function
    End Class

    ''' <summary>GETVARIABLEFROMPROGRESS(name, progress statement): a global variable of a progress statement (a version of the estimate).</summary>
    Public Class GetVariableFromProgress
        Inherits QDVFunction
        Protected ReadOnly _Estimate As Estimate
        Public Sub New(ByVal Estimate As Estimate)
            Me.New("GETVARIABLEFROMPROGRESS", Estimate)
        End Sub
        Protected Sub New(name As String, estimate As Estimate)
            MyBase.New(name, Volatility.Automatic)
            _Estimate = estimate
        End Sub
        ''' <summary>
        ''' By default the version is the second argument as a number, or the estimate's current
        ''' progress statement when it is absent or empty.
        ''' </summary>
        Protected Overridable Function VersionOf(arguments As IArguments) As Integer
            Return CInt(Arg(arguments, 1, CDbl(_Estimate.ProgressStatement)))
        End Function
        Protected Overrides Function Compute(arguments As IArguments) As Object
            Dim info As Estimate.GlobalVarInfo = Nothing
            ' An unknown variable name gives an empty cell rather than an error.
            If _Estimate.GetGlobalVariables(VersionOf(arguments)).TryGetValue(ArgText(arguments, 0), info) Then Return info.Value
            Return Nothing
        End Function
    End Class

    ''' <summary>GETVARIABLEFROMVERSION(name, version): a global variable of a version given by its number or its ID.</summary>
    Public Class GetVariableFromVersion
        Inherits GetVariableFromProgress
        Public Sub New(ByVal Estimate As Estimate)
            MyBase.New("GETVARIABLEFROMVERSION", Estimate)
        End Sub
        ''' <summary>
        ''' A numeric argument is the version number itself. Text is matched, ignoring case, against
        ''' the ID and then the letter of each known version, and the first match wins. Unmatched
        ''' text and a missing argument both fall back to the current progress statement.
        ''' </summary>
        Protected Overrides Function VersionOf(arguments As IArguments) As Integer
            Dim v = Arg(arguments, 1, Nothing)
            If v Is Nothing Then Return _Estimate.ProgressStatement
            If IsNumeric(v) Then Return CInt(v)
            For Each kvp In _Estimate.GetFullVersionsInfo()
                If String.Equals(kvp.Value.ID, CStr(v), StringComparison.OrdinalIgnoreCase) OrElse String.Equals(kvp.Value.Letter, CStr(v), StringComparison.OrdinalIgnoreCase) Then Return kvp.Key
            Next
            Return _Estimate.ProgressStatement
        End Function
    End Class

    ''' <summary>GETVERSIONID(): the ID of the version of the estimate.</summary>
    Public Class GetVersionID
        Inherits QDVFunction
        Private ReadOnly _Estimate As Estimate
        Public Sub New(ByVal Estimate As Estimate)
            MyBase.New("GETVERSIONID", Volatility.Automatic)
            _Estimate = Estimate
        End Sub
        Protected Overrides Function Compute(arguments As IArguments) As Object
            Return _Estimate.GetVersionID()
        End Function
    End Class

    ''' <summary>
    ''' GETDATAFROMMINUTE(field, value, sum field, use quantities, use options, grouped, guid of task
    ''' [, with overhead minute]): the sum of a field of the rows of the minutes whose field equals
    ''' the value (of the task of that guid only, when given), multiplied by the quantities of their
    ''' tasks with use quantities, the options included with use options.
    ''' </summary>
    Public Class GetDataFromMinute
        Inherits QDVFunction
        Private ReadOnly _Estimate As Estimate
        Private ReadOnly _OverheadByDefault As Boolean
        Public Sub New(ByVal Estimate As Estimate, ByVal WithOverheadMinute As Boolean)
            MyBase.New("GETDATAFROMMINUTE", Volatility.Automatic)
            _Estimate = Estimate
            _OverheadByDefault = WithOverheadMinute
        End Sub
        ''' <summary>
        ''' Collects the minutes of the current version that are shown on screen, weighted per
        ''' owning task. It then reads each task's rows and adds the sum field of every row whose
        ''' field equals the value, multiplied by that task's weight.
        ''' </summary>
        Protected Overrides Function Compute(arguments As IArguments) As Object
            Dim field = ArgText(arguments, 0)
            Dim value = ArgText(arguments, 1)
            Dim sumField = ArgText(arguments, 2, "Quantity")
            ' An empty third argument passed as text also falls back to Quantity.
            If sumField = "" Then sumField = "Quantity"
            Dim useQuantities = ArgBool(arguments, 3, False)
            Dim useOptions = ArgBool(arguments, 4, False)
            Dim guid = ArgText(arguments, 6)
            Dim withOverhead = ArgBool(arguments, 7, _OverheadByDefault)
            Dim tasks As New Dictionary(Of String, Double)
            For Each r As DataRow In _Estimate.GetDataTable("SELECT BoQHexIndex, BoQLinkedToParent, BoQInternalQuantity, BoQIsAnOption, BoQGuid FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQIsAMinute <> 0 AND BoQPosOnScreen >= 0",
                                                           Estimate.P("@Version", _Estimate.ProgressStatement)).Rows
                ' Options (BoQIsAnOption > 0) are left out unless use options is true.
                If Not useOptions AndAlso CInt(If(IsDBNull(r(3)), 0, r(3))) > 0 Then Continue For
                If guid <> "" AndAlso Not String.Equals(CStr(r(4)), guid, StringComparison.OrdinalIgnoreCase) Then Continue For
                ' A minute is counted under its linked parent when it has one, otherwise under its
                ' own index. Several minutes with the same owner add up: two minutes of quantities
                ' 2 and 3 give a weight of 5 with use quantities, and 2 without. A null quantity
                ' counts as 1.
                Dim owner = If(IsDBNull(r(1)) OrElse CStr(r(1)) = "", CStr(r(0)), CStr(r(1)))
                Dim q = If(useQuantities, CDbl(If(IsDBNull(r(2)), 1, r(2))), 1.0)
                tasks(owner) = If(tasks.ContainsKey(owner), tasks(owner), 0) + q
            Next
            ' The overhead minute is added with weight 1, but only when no task guid restricts the
            ' search.
            If withOverhead AndAlso guid = "" Then tasks(Common.OverheadMinuteIndex) = 1
            Dim total As Double = 0
            For Each task In tasks
                ' GetRowInfo fills these two dictionaries per row key, so values(field) and
                ' values(sumField) are matched through the same key.
                Dim values As New Dictionary(Of String, Dictionary(Of Integer, Object)) From {{field, New Dictionary(Of Integer, Object)}, {sumField, New Dictionary(Of Integer, Object)}}
                _Estimate.GetRowInfo(task.Key, -1, -1, values, False, False, True, True, Estimate.KindAndNames.None, False, 0, True)
                For Each kvp In values(field)
                    ' The comparison is on text and ignores case, so the number 5 matches "5".
                    If Not String.Equals(If(kvp.Value, "").ToString(), value, StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim v As Object = Nothing
                    If values(sumField).TryGetValue(kvp.Key, v) AndAlso v IsNot Nothing AndAlso IsNumeric(v) Then total += CDbl(v) * task.Value
                Next
            Next
            Return total
        End Function
    End Class

    ''' <summary>GETDATAFROMWBS(item, field): a field of an item of the WBS (given by its label or its index).</summary>
    Public Class GetDataFromWBS
        Inherits QDVFunction
        Protected ReadOnly _Estimate As Estimate
        Public Sub New(ByVal Estimate As Estimate)
            Me.New("GETDATAFROMWBS", Estimate)
        End Sub
        Protected Sub New(name As String, estimate As Estimate)
            MyBase.New(name, Volatility.Automatic)
            _Estimate = estimate
        End Sub
        ''' <summary>
        ''' Builds a fresh analytics object on every call, so each evaluation sees the current WBS
        ''' of the current progress statement.
        ''' </summary>
        Protected Function Items() As Dictionary(Of String, Dictionary(Of String, Object))
            Return New clQDVAnalytics(_Estimate).WbsValues(_Estimate.ProgressStatement)
        End Function
        Protected Overrides Function Compute(arguments As IArguments) As Object
            Dim key = ArgText(arguments, 0)
            Dim field = ArgText(arguments, 1)
            For Each kvp In Items()
                ' An item matches either by its key exactly or by its WBS_Item label ignoring
                ' case, and only the first match is used. An unknown field of a matching item
                ' gives an empty cell.
                If kvp.Key = key OrElse String.Equals(If(kvp.Value("WBS_Item"), "").ToString(), key, StringComparison.OrdinalIgnoreCase) Then
                    Dim v As Object = Nothing
                    If kvp.Value.TryGetValue(field, v) Then Return v
                    Return Nothing
                End If
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' GETDATAFROMWBSEXTENDED(field, value, sum field, use quantities, use options): the sum of a
    ''' field of the items of the WBS whose field equals the value.
    ''' </summary>
    Public Class GetDataFromWBSExtended
        Inherits GetDataFromWBS
        Private ReadOnly _OnlyTasks As Boolean
        Public Sub New(ByVal Estimate As Estimate, ByVal OnlyTasks As Boolean)
            MyBase.New("GETDATAFROMWBSEXTENDED", Estimate)
            _OnlyTasks = OnlyTasks
        End Sub
        Protected Overrides Function Compute(arguments As IArguments) As Object
            Dim field = ArgText(arguments, 0)
            Dim value = ArgText(arguments, 1)
            Dim sumField = ArgText(arguments, 2, "WBS_Quantity")
            Dim useQuantities = ArgBool(arguments, 3, False)
            Dim useOptions = ArgBool(arguments, 4, False)
            Dim flags As New Dictionary(Of String, Integer())
            ' Per BoQ index, f(0) is the minute flag and f(1) the option flag, both 0 when null.
            For Each r As DataRow In _Estimate.GetDataTable("SELECT BoQHexIndex, BoQIsAMinute, BoQIsAnOption FROM BoQ WHERE ProgressStatementItBelongs = @Version", Estimate.P("@Version", _Estimate.ProgressStatement)).Rows
                flags(CStr(r(0))) = {CInt(If(IsDBNull(r(1)), 0, r(1))), CInt(If(IsDBNull(r(2)), 0, r(2)))}
            Next
            Dim total As Double = 0
            For Each kvp In Items()
                Dim f As Integer() = Nothing
                ' WBS items with no row in the BoQ of the current version are ignored.
                If Not flags.TryGetValue(kvp.Key, f) Then Continue For
                ' With only tasks set, items that are not minutes are skipped.
                If _OnlyTasks AndAlso f(0) = 0 Then Continue For
                If Not useOptions AndAlso f(1) > 0 Then Continue For
                Dim v As Object = Nothing
                If Not kvp.Value.TryGetValue(field, v) OrElse Not String.Equals(If(v, "").ToString(), value, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim s As Object = Nothing
                If kvp.Value.TryGetValue(sumField, s) AndAlso s IsNot Nothing AndAlso IsNumeric(s) Then
                    ' With the quantities, the value counts as many times as the parents multiply the item
                    ' (the internal quantity over the quantity of the item).
                    Dim factor As Double = 1
                    Dim q As Object = Nothing, qi As Object = Nothing
                    ' For example, WBS_Quantity 2 and WBS_InternalQuantity 10 give a factor of 5,
                    ' so a sum field of 3 adds 15. A zero or non-numeric quantity leaves the
                    ' factor at 1.
                    If useQuantities AndAlso kvp.Value.TryGetValue("WBS_Quantity", q) AndAlso kvp.Value.TryGetValue("WBS_InternalQuantity", qi) AndAlso
                       IsNumeric(q) AndAlso IsNumeric(qi) AndAlso CDbl(q) <> 0 Then factor = CDbl(qi) / CDbl(q)
                    total += CDbl(s) * factor
                End If
            Next
            Return total
        End Function
    End Class

    ''' <summary>GETDATAFROMOVERHEAD(sheet, cell): a value of the overhead workbook of the estimate.</summary>
    Public Class GetDataFromOverhead
        Inherits QDVFunction
        Private ReadOnly _Estimate As Estimate
        Public Sub New(ByVal Estimate As Estimate)
            MyBase.New("GETDATAFROMOVERHEAD", Volatility.Automatic)
            _Estimate = Estimate
        End Sub
        Protected Overrides Function Compute(arguments As IArguments) As Object
            ' With no overhead workbook, or no sheet of that name, the result is an empty cell.
            Dim wb = _Estimate.GetOverheadWorkbook()
            If wb Is Nothing Then Return Nothing
            Dim ws = wb.Worksheets(ArgText(arguments, 0))
            If ws Is Nothing Then Return Nothing
            ' The cell address defaults to A1 when the second argument is absent or empty.
            Return ws.Range(ArgText(arguments, 1, "A1")).Value
        End Function
    End Class

End Namespace
