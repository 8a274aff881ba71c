' Command that draws or clears borders on the wrapped range, as chosen by a keyword from the
' caller. The constructor stores the keyword, and Execute matches it with Select Case. Each case
' sets weight and line style on one edge, on the whole Borders collection, or on the four outer
' edges. A keyword that matches no case changes nothing, but Execute still returns True, so the
' command is recorded as done.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Color
Public Class MyBorderCommand
    Inherits MyCommandRange

    ''' <summary>
    ''' Border layout keyword: Bottom, Top, Left, Right, No, All, Thick or Outside are the values
    ''' Execute reacts to.
    ''' </summary>
    Private Border As String

    Public Sub New(ByVal range As IRange,
                  Border As String)
        MyBase.New(range)

        Me.Border = Border
    End Sub
#Region "Spreadsheetgear Command"

    Public Overrides ReadOnly Property UndoText As String
        Get
            Return My.Resources.Undo_Borders
        End Get
    End Property


    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            Return Commands.CommandRangeUndoFlags.Values
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean

        Select Case Border
            Case "Bottom"
                ' Single-edge keywords set weight before line style on that one edge and leave the
                ' other three edges as they were.
                rng.Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Thin
                rng.Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continuous
            Case "Top"
                rng.Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Thin
                rng.Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continuous
            Case "Left"
                rng.Borders(BordersIndex.EdgeLeft).Weight = BorderWeight.Thin
                rng.Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.Continuous
            Case "Right"
                rng.Borders(BordersIndex.EdgeRight).Weight = BorderWeight.Thin
                rng.Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.Continuous
            Case "No"
                ' 'No' sets LineStyle None on the whole Borders collection rather than on named
                ' edges, so it clears every line the collection covers.
                rng.Borders.Weight = BorderWeight.Thin
                rng.Borders.LineStyle = LineStyle.None
            Case "All"
                ' 'All' gives thin continuous lines through the whole Borders collection, not only
                ' the outer edges.
                rng.Borders.Weight = BorderWeight.Thin
                rng.Borders.LineStyle = LineStyle.Continuous
            Case "Thick"
                ' 'Thick' sets Medium weight on the four outer edges only; no inside line is
                ' touched.
                rng.Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Medium
                rng.Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Medium
                rng.Borders(BordersIndex.EdgeLeft).Weight = BorderWeight.Medium
                rng.Borders(BordersIndex.EdgeRight).Weight = BorderWeight.Medium
                rng.Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continuous
                rng.Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continuous
                rng.Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.Continuous
                rng.Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.Continuous
            Case "Outside"
                ' 'Outside' covers the same four outer edges as 'Thick' but with Thin weight.
                rng.Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Thin
                rng.Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Thin
                rng.Borders(BordersIndex.EdgeLeft).Weight = BorderWeight.Thin
                rng.Borders(BordersIndex.EdgeRight).Weight = BorderWeight.Thin
                rng.Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continuous
                rng.Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continuous
                rng.Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.Continuous
                rng.Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.Continuous
        End Select

        Return True
    End Function



#End Region

End Class
