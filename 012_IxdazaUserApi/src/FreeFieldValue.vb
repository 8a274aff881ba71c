''' <summary>
''' Converts four text-style flags and a colour marking to and from a fixed ten-character code.
''' Positions 4 to 7 hold X or a space for strikethrough, italic, bold and underline, and position 8
''' holds a colour letter. LoadFromString parses that layout and ToString writes it back, so the two
''' round-trip except for letter case and the unread positions 0 to 3 and 9.
''' </summary>
Public Class FreeFieldValue

    Public Sub New()
        Bold = False
        Italic = False
        Underline = False
        Strikethrough = False
    End Sub

    Public Property Bold As Boolean

    Public Property Italic As Boolean

    Public Property Underline As Boolean

    Public Property Strikethrough As Boolean

    Public Property Color As NomenclatureColorMarking


    Public Sub LoadFromString(value As String)
        ' Only the length is checked for the outer positions. A string longer than ten characters
        ' is accepted, and characters 0 to 3 and 9 onward are never read. Each flag position must
        ' be X, x or a space, and anything else throws.
        If value.Length < 10 Then Throw New ArgumentException("The value of 'FreeField' is not valid.", "value")

        Dim strk, italic, bold, undln As Boolean
        Select Case value(4)
            Case "X", "x"
                strk = True
            Case " "
                strk = False
            Case Else
                Throw New ArgumentException("The value of 'FreeField' is not valid.", "value")
        End Select

        Select Case value(5)
            Case "X", "x"
                italic = True
            Case " "
                italic = False
            Case Else
                Throw New ArgumentException("The value of 'FreeField' is not valid.", "value")
        End Select

        Select Case value(6)
            Case "X", "x"
                bold = True
            Case " "
                bold = False
            Case Else
                Throw New ArgumentException("The value of 'FreeField' is not valid.", "value")
        End Select

        Select Case value(7)
            Case "X", "x"
                undln = True
            Case " "
                undln = False
            Case Else
                Throw New ArgumentException("The value of 'FreeField' is not valid.", "value")
        End Select

        Dim clr As NomenclatureColorMarking
        ' For example, "    XX  G " gives strikethrough and italic, no bold or underline, and
        ' Green. A space here means AllColors.
        Select Case value(8)
            Case " "
                clr = NomenclatureColorMarking.AllColors
            Case "Y", "y"
                clr = NomenclatureColorMarking.Yellow
            Case "G", "g"
                clr = NomenclatureColorMarking.Green
            Case "O", "o"
                clr = NomenclatureColorMarking.Orange
            Case "B", "b"
                clr = NomenclatureColorMarking.Blue
            Case "P", "p"
                clr = NomenclatureColorMarking.Pink
            Case "V", "v"
                clr = NomenclatureColorMarking.Purple
            Case "R", "r"
                clr = NomenclatureColorMarking.Red
            Case Else
                Throw New ArgumentException("The value of 'FreeField' is not valid.", "value")
        End Select

        ' Properties are assigned only after every position has been validated, so a rejected
        ' string leaves the object unchanged.
        Me.Bold = bold
        Me.Italic = italic
        Me.Strikethrough = strk
        Me.Underline = undln
        Me.Color = clr
    End Sub


    Public Overrides Function ToString() As String
        ' Starting from ten spaces makes unset flags and unwritten positions come out blank.
        ' Letters are always written in upper case.
        Dim clearFF() As Char = New String(" ", 10).ToCharArray

        If Strikethrough Then
            clearFF(4) = "X"
        End If
        If Italic Then
            clearFF(5) = "X"
        End If
        If Bold Then
            clearFF(6) = "X"
        End If
        If Underline Then
            clearFF(7) = "X"
        End If

        Select Case Color
            Case NomenclatureColorMarking.Blue
                clearFF(8) = "B"
            Case NomenclatureColorMarking.Green
                clearFF(8) = "G"
            Case NomenclatureColorMarking.Orange
                clearFF(8) = "O"
            Case NomenclatureColorMarking.Pink
                clearFF(8) = "P"
            Case NomenclatureColorMarking.Purple
                clearFF(8) = "V"
            Case NomenclatureColorMarking.Red
                clearFF(8) = "R"
            Case NomenclatureColorMarking.Yellow
                clearFF(8) = "Y"
            ' AllColors and any value without its own letter map to a space, which LoadFromString
            ' reads back as AllColors.
            Case Else
                clearFF(8) = " "
        End Select
        Return New String(clearFF)

    End Function

End Class
