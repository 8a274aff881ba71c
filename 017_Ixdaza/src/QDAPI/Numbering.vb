Imports System.Globalization

Namespace QDAPI

    ''' <summary>
    ''' The rules the items of the WBS are numbered with: one rule per level (7 levels), each with
    ''' its kind of number (digits, letters, Roman figures), its first value, its step and the text
    ''' written before it (the separator: "1", "1.1"). The rules are kept as a text (ToStorageString) in the estimate.
    ''' </summary>
    <Serializable>
    Public Class NumberingRules

        Public Enum Type_NB
            [None] = 0
            Numeric = 1
            Letters = 2
            Roman = 3
        End Enum

        Public Structure Rules
            ''' <summary>The level the rule applies to (1 to 7).</summary>
            Public NB_Level As Integer
            ''' <summary>The text written before the number at this level ("" at level 1, "." below).</summary>
            Public NB_start As String
            ''' <summary>The first value ("1", "A", "I"...).</summary>
            Public NB_Variable As String
            ''' <summary>A text written after the number at this level.</summary>
            Public NB_End As String
            ''' <summary>Letters and Roman figures in upper case.</summary>
            Public NB_Ucase As Boolean
            Public NB_Type As Type_NB
            ''' <summary>The step between two brothers.</summary>
            Public NB_Pas As Integer
            ''' <summary>The separator of the level in the short form of the rules.</summary>
            Public Separator As String
            ''' <summary>Letters rather than digits (the short form of the rule).</summary>
            Public Alphanumeric As Boolean
            Public LowerCasing As Boolean
        End Structure

        Public Const Levels As Integer = 7

        Public NumberingArray(Levels - 1) As Rules

        Public Sub New()
            For i = 0 To Levels - 1
                NumberingArray(i) = New Rules With {.NB_Level = i + 1, .NB_start = If(i = 0, "", "."), .NB_Variable = "1", .NB_Ucase = True, .NB_Type = Type_NB.Numeric, .NB_Pas = 1, .Separator = "."}
            Next
        End Sub

        Private Shared Function Letters(n As Integer) As String
            Dim s As String = ""
            While n > 0
                n -= 1
                s = ChrW(AscW("A"c) + n Mod 26) & s
                n \= 26
            End While
            Return s
        End Function

        Private Shared Function Roman(n As Integer) As String
            If n <= 0 Then Return n.ToString(CultureInfo.InvariantCulture)
            Dim values = {1000, 900, 500, 400, 100, 90, 50, 40, 10, 9, 5, 4, 1}
            Dim figures = {"M", "CM", "D", "CD", "C", "XC", "L", "XL", "X", "IX", "V", "IV", "I"}
            Dim s As String = ""
            For i = 0 To values.Length - 1
                While n >= values(i)
                    s &= figures(i)
                    n -= values(i)
                End While
            Next
            Return s
        End Function

        ''' <summary>The value a first value stands for ("3", "C", "III" -> 3).</summary>
        Private Shared Function StartValue(rule As Rules) As Integer
            Dim text = If(rule.NB_Variable, "").Trim().ToUpperInvariant()
            If text = "" Then Return 1
            Dim n As Integer
            If Integer.TryParse(text, n) Then Return n
            If rule.NB_Type = Type_NB.Roman Then
                For i = 1 To 4000
                    If Roman(i) = text Then Return i
                Next
            End If
            n = 0
            For Each c In text
                If c < "A"c OrElse c > "Z"c Then Return 1
                n = n * 26 + (AscW(c) - AscW("A"c) + 1)
            Next
            Return n
        End Function

        ''' <summary>The text of the Counter-th item (1, 2...) at a level (1 to 7).</summary>
        Public Function FormatLevel(ByVal Level As Integer, ByVal Counter As Integer) As String
            Dim rule = NumberingArray(Math.Max(0, Math.Min(Levels - 1, Level - 1)))
            Dim value = StartValue(rule) + (Counter - 1) * If(rule.NB_Pas = 0, 1, rule.NB_Pas)
            Dim text As String
            Dim kind = If(rule.NB_Type = Type_NB.None, If(rule.Alphanumeric, Type_NB.Letters, Type_NB.Numeric), rule.NB_Type)
            Select Case kind
                Case Type_NB.Letters : text = Letters(value)
                Case Type_NB.Roman : text = Roman(value)
                Case Else : text = value.ToString(CultureInfo.InvariantCulture)
            End Select
            If kind <> Type_NB.Numeric Then text = If(rule.NB_Ucase AndAlso Not rule.LowerCasing, text.ToUpperInvariant(), text.ToLowerInvariant())
            Return If(rule.NB_start, "") & text & If(rule.NB_End, "")
        End Function

        ''' <summary>The label of an item from the counters of its levels (counters(1) = its place at level 1...).</summary>
        Public Function GetLabel(ByVal Counters As IList(Of Integer), ByVal Level As Integer, Optional ByVal StartingText As String = "") As String
            Dim label As String = If(StartingText, "")
            For l = 1 To Level
                label &= FormatLevel(l, Counters(l))
            Next
            Return label
        End Function

        ''' <summary>The rules as one text (to keep them in the estimate).</summary>
        Public Function ToStorageString() As String
            Return String.Join("|", NumberingArray.Select(Function(r) String.Join(";", {r.NB_Level.ToString(CultureInfo.InvariantCulture), Comments.Escape(If(r.NB_start, "")),
                Comments.Escape(If(r.NB_Variable, "")), If(r.NB_Ucase, "1", "0"), CInt(r.NB_Type).ToString(CultureInfo.InvariantCulture),
                r.NB_Pas.ToString(CultureInfo.InvariantCulture), Comments.Escape(If(r.Separator, "")), If(r.Alphanumeric, "1", "0"), If(r.LowerCasing, "1", "0"), Comments.Escape(If(r.NB_End, ""))})))
        End Function

        Public Shared Function FromStorageString(ByVal Text As String) As NumberingRules
            Dim result As New NumberingRules
            If String.IsNullOrEmpty(Text) Then Return result
            Dim parts = Text.Split("|"c)
            For i = 0 To Math.Min(Levels - 1, parts.Length - 1)
                Dim f = parts(i).Split(";"c)
                If f.Length < 9 Then Continue For
                result.NumberingArray(i) = New Rules With {.NB_Level = CInt(f(0)), .NB_start = Comments.Unescape(f(1)), .NB_Variable = Comments.Unescape(f(2)), .NB_Ucase = f(3) = "1",
                                                           .NB_Type = CType(CInt(f(4)), Type_NB), .NB_Pas = CInt(f(5)), .Separator = Comments.Unescape(f(6)), .Alphanumeric = f(7) = "1", .LowerCasing = f(8) = "1",
                                                           .NB_End = If(f.Length > 9, Comments.Unescape(f(9)), "")}
            Next
            Return result
        End Function

    End Class

End Namespace
