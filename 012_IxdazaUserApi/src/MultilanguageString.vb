' Stores text in several languages inside one raw string made of native text followed by
' {LOCALE}text segments, such as "Hallo{EN}Hello{FR}Bonjour". SetText and GetText edit and read
' single segments through the private shared helpers and always replace RawString as a whole, so
' its setter can raise PropertyChanged on a real change. Locale ids are upper-cased on write and
' lookup. Reads fall back from a full locale to its two-letter prefix and then to English
' segments. Concat builds a new instance and leaves both inputs unchanged.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

Public Class MultilanguageString
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The native group takes the leading text up to the first brace. Each {id} marker adds one
    ''' capture to locale_id, in order, and the lazy parts let text follow every marker.
    ''' </summary>
    Private Const multilangPattern As String = "^(?<native>[^\{]+)?(\{(?<locale_id>.+?)\}.*?)*$"
    Private Shared ReadOnly multilangRegex As New Regex(multilangPattern, RegexOptions.Compiled Or RegexOptions.Singleline)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property RawString As String
        Get
            Return _RawString
        End Get
        Set(value As String)
            ' Nothing is stored as an empty string, and the event fires only when the new value
            ' differs from the old one.
            If value Is Nothing Then
                value = ""
            End If

            If Not value.Equals(_RawString) Then
                _RawString = value
                OnPropertyChanged(NameOf(RawString))
            End If
        End Set
    End Property
    Private _RawString As String = Nothing

    Public ReadOnly Property Languages As IEnumerable(Of String)
        Get
            Return GetLanguages(RawString)
        End Get
    End Property

    ''' <summary>
    ''' The field is written directly here, so no PropertyChanged event is raised for the initial
    ''' value.
    ''' </summary>
    Public Sub New(rawString As String)
        If rawString Is Nothing Then
            rawString = ""
        End If

        _RawString = rawString
    End Sub


    Public Sub Clear()
        RawString = ""
    End Sub


    ''' <summary>
    ''' An empty or Nothing locale replaces the native text. Any other locale replaces or appends
    ''' its own segment.
    ''' </summary>
    Public Sub SetText(text As String, locale As String)
        If locale = "" Then
            RawString = WriteNativeTextToRawString(text, RawString)
        Else
            RawString = WriteLocalizedStringToMultiLanguage(text, RawString, locale, True)
        End If
    End Sub


    Public Function GetText(locale As String) As String
        Dim r As String = Nothing

        ' If the native text is empty, the localized lookup is used, and it treats an empty id as
        ' EN-US. For "{DE}Hallo{EN}Hello", GetText("") returns "Hello".
        If locale = "" Then
            r = GetExactStringFromMultiLanguage(RawString, locale)
            If String.IsNullOrEmpty(r) Then
                r = GetLocalizedStringFromMultiLanguage(RawString, locale, False)
            End If
        Else
            r = GetLocalizedStringFromMultiLanguage(RawString, locale, False)
        End If

        Return r
    End Function

    ''' <summary>
    ''' Uses the union of both language lists, with this instance's order first. A language present
    ''' on only one side is filled through GetText's fallback on the other side.
    ''' </summary>
    Public Function Concat(second As MultilanguageString) As MultilanguageString
        Dim r As New MultilanguageString("")
        Dim lst As New List(Of String)
        For Each l In Languages
            lst.Add(l)
        Next

        For Each l In second.Languages
            ' The check ignores case, so "en" and "EN" count once.
            If Not lst.Contains(l, StringComparer.OrdinalIgnoreCase) Then lst.Add(l)
        Next

        For Each l In lst
            Dim s As String = GetText(l) & second.GetText(l)
            r.SetText(s, l)
        Next

        Return r
    End Function

    ''' <summary>
    ''' Appends the string to every existing language. An instance with an empty raw string has no
    ''' languages, so the result is empty.
    ''' </summary>
    Public Function Concat(second As String) As MultilanguageString
        Dim r As New MultilanguageString("")
        Dim lst As New List(Of String)
        For Each l In Languages
            lst.Add(l)
        Next

        For Each l In lst
            Dim s As String = GetText(l) & second
            r.SetText(s, l)
        Next

        Return r
    End Function


    Private Shared Function WriteNativeTextToRawString(nativeText As String, rawMultiLanguageString As String) As String
        ' Both braces become ')' so the new text cannot be parsed as a locale marker.
        nativeText = nativeText.Replace("{", ")")
        nativeText = nativeText.Replace("}", ")")

        ' Everything from the first brace on is kept and prefixed with the new text. For example,
        ' "Hallo{EN}Hello" with "Hi" becomes "Hi{EN}Hello".
        Dim nativeIndex As Integer = rawMultiLanguageString.IndexOf("{"c)
        If nativeIndex >= 0 Then
            rawMultiLanguageString = rawMultiLanguageString.Substring(nativeIndex)
        Else
            rawMultiLanguageString = ""
        End If

        Return nativeText & rawMultiLanguageString
    End Function


    Private Shared Function GetLanguages(rawMultiLanguageString As String) As IEnumerable(Of String)
        Dim m As Match = multilangRegex.Match(rawMultiLanguageString)
        Dim l As New List(Of String)

        If m.Success Then
            ' "" stands for the native text and is listed first when leading text exists. An empty
            ' raw string yields an empty list.
            If m.Groups("native").Success Then
                l.Add("")
            End If

            For Each c As Capture In m.Groups("locale_id").Captures
                l.Add(c.Value)
            Next
        End If

        Return l
    End Function


    Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub


    Private Shared Function GetLocalizedStringFromMultiLanguage(MultiLanguageString As String, LanguageId As String, NativeIfBlank As Boolean) As String

        Dim b As Boolean = False
        Dim r, l As String
        r = ""

        l = UCase(Trim(LanguageId))
        If LanguageId = "" Then l = "EN-US"

        ' An empty id is looked up as EN-US. Lookup order is the exact upper-cased id, then its
        ' first two letters if the id has five characters, then either the native text or {EN-US}
        ' and {EN}, depending on NativeIfBlank.
        If InStr(MultiLanguageString, "{" & l & "}") = 0 Then
            ' Ids of any other length skip the English fallback and go straight to the no-match
            ' branch below.
            If l.Length = 5 Then
                l = l.Substring(0, 2)
                If InStr(MultiLanguageString, "{" & l & "}") = 0 Then

                    If NativeIfBlank = True Then
                        Return GetExactStringFromMultiLanguage(MultiLanguageString, "")
                    Else
                        If InStr(MultiLanguageString, "{EN-US}") = 0 Then
                            If InStr(MultiLanguageString, "{EN}") = 0 Then
                                b = False
                            Else
                                l = "EN"
                                b = True
                            End If
                        Else
                            l = "EN-US"
                            b = True
                        End If

                    End If

                Else
                    b = True
                End If
            End If
        Else
            b = True
        End If

        If b = True Then
            Dim posl, posn As Integer
            posl = InStr(MultiLanguageString, "{" & l & "}")
            ' InStr and Mid are 1-based. The segment is the text after the marker up to the next
            ' '{' or the end, so "{EN}Hi{DE}Hallo" with EN gives "Hi".
            posn = InStr(Mid(MultiLanguageString, posl + Len("{" & l & "}")), "{")
            If posn > 0 Then
                r = Left(Mid(MultiLanguageString, posl + Len("{" & l & "}")), posn - 1)
            Else
                r = Mid(MultiLanguageString, posl + Len("{" & l & "}"))
            End If

            If NativeIfBlank = True Then
                If r <> "" Then
                    Return r
                Else
                    Return GetExactStringFromMultiLanguage(MultiLanguageString, "")
                End If
            Else
                Return r
            End If
        Else
            ' With no match, a raw string that starts with a marker returns its first segment's
            ' text; otherwise it returns the native text.
            If InStr(MultiLanguageString, "{") = 1 Then
                Dim posn, posn2 As Integer
                posn = InStr(2, MultiLanguageString, "}")
                If posn > 0 Then
                    posn2 = InStr(Mid(MultiLanguageString, posn + 1), "{")
                    If posn2 > 0 Then
                        Return Left(Mid(MultiLanguageString, posn + 1), posn2 - 1)
                    Else
                        Return Mid(MultiLanguageString, posn + 1)
                    End If
                End If
            Else
                Return GetExactStringFromMultiLanguage(MultiLanguageString, "")
            End If
        End If
        ' This is reached only when the string starts with '{' but has no '}' after it, and the
        ' raw string is then returned unchanged.
        Return MultiLanguageString

    End Function

    Private Shared Function GetExactStringFromMultiLanguage(MultiLanguageString As String, LanguageId As String) As String
        Dim l As String
        ' A non-empty id must match exactly, with no fallback, and a missing segment gives "". An
        ' empty id returns the text before the first '{', or the whole string when there is none.
        If LanguageId <> "" Then

            l = UCase(Trim(LanguageId))
            If InStr(MultiLanguageString, "{" & l & "}") = 0 Then
                Return ""
            Else
                Dim posl, posn As Integer
                posl = InStr(MultiLanguageString, "{" & l & "}")
                posn = InStr(Mid(MultiLanguageString, posl + Len("{" & l & "}")), "{")
                If posn > 0 Then
                    Return Left(Mid(MultiLanguageString, posl + Len("{" & l & "}")), posn - 1)
                Else
                    Return Mid(MultiLanguageString, posl + Len("{" & l & "}"))
                End If
            End If
        Else
            Dim posn As Integer
            posn = InStr(MultiLanguageString, "{")
            If posn > 0 Then
                Return Left(MultiLanguageString, posn - 1)
            Else
                Return MultiLanguageString
            End If
        End If

    End Function

    Private Shared Function WriteLocalizedStringToMultiLanguage(StringToWrite As String, MultiLanguageString As String, LanguageId As String, Optional OverwriteExisting As Boolean = True) As String

        StringToWrite = StringToWrite.Replace("{", ")")
        StringToWrite = StringToWrite.Replace("}", ")")

        Dim l As String

        l = Trim(UCase(LanguageId))

        ' An empty id leaves the string unchanged, because native text is written by
        ' WriteNativeTextToRawString.
        If Trim(l) = "" Then
            Return MultiLanguageString
        Else

            Dim posl As Integer
            posl = InStr(MultiLanguageString, "{" & l & "}")
            ' A new locale is appended after all existing segments.
            If posl = 0 Then
                MultiLanguageString = MultiLanguageString & "{" & l & "}" & StringToWrite
            Else
                If OverwriteExisting = True Then
                    Dim posn As Integer
                    Dim tmpstr As String
                    ' posl + Len(marker) - 1 is the marker's closing brace, and the old text runs
                    ' from there to the next '{'. For example, setting EN to "Hey" in
                    ' "Hi{EN}Hello{DE}Hallo" gives "Hi{EN}Hey{DE}Hallo".
                    tmpstr = Mid(MultiLanguageString, posl + Len("{" & l & "}") - 1)
                    posn = InStr(tmpstr, "{")
                    If posn > 0 Then
                        MultiLanguageString = Left(MultiLanguageString, posl + Len("{" & l & "}") - 1) & StringToWrite & Mid(tmpstr, posn)
                    Else
                        MultiLanguageString = Left(MultiLanguageString, posl + Len("{" & l & "}") - 1) & StringToWrite
                    End If
                End If
            End If
            If OverwriteExisting = False Then
                Dim posn As Integer
                posn = InStr(MultiLanguageString, "{")

                If posn > 0 Then MultiLanguageString = MultiLanguageString.Substring(posn - 1)
            End If

            Return MultiLanguageString
        End If
    End Function

End Class
