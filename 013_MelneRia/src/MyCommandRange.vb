' Abstract base for this project's range commands, plus the format-cells command built on it. The
' base keeps the target range in a protected field that each subclass's Execute writes to. It also
' gives each instance a fresh GUID, used both as CommandID and as DisplayText. Subclasses supply
' the undo text and undo flags. The format-cells command applies a bundle of settings and skips
' each one whose field holds its "unset" marker.
Imports SpreadsheetGear
Imports LorsaTro.Common
Public MustInherit Class MyCommandRange
    Inherits Commands.CommandRange
    Implements I_MyCommandRange

    ''' <summary>
    ''' Subclasses read and change cells only through this reference in their Execute.
    ''' </summary>
    Protected rng As IRange 'Un stockage de la range sous forme de IRange
    Public Sub New(ByVal range As IRange)
        MyBase.New(range)
        rng = range
    End Sub

#Region "Spreadsheetgear Command"

    Public MustOverride ReadOnly Property UndoText As String Implements I_MyCommandRange.UndoText

    ''' <summary>
    ''' Created once per instance, so two commands on the same range still have different IDs.
    ''' </summary>
    Private _CommandID As String = Guid.NewGuid().ToString()
    Public ReadOnly Property CommandID() As String Implements I_MyCommandRange.CommandID
        Get
            Return _CommandID
        End Get
    End Property

    ''' <summary>
    ''' Because this is a GUID, it never equals "Entry", the text MyFullyLockedCommandmanager
    ''' blocks.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayText As String
        Get
            Return CommandID
        End Get
    End Property

#End Region

End Class

Public Class MyFormatcells
    Inherits MyCommandRange

    ''' <summary>
    ''' Settings to apply. Integer fields at -3, Orientation at -100, empty strings and colours
    ''' equal to Nothing each mean "leave this attribute as it is".
    ''' </summary>
    Private FormatCellsData As FormatCellsData

    Public Sub New(ByVal range As IRange, ByVal FormatCellsData As FormatCellsData)

        MyBase.New(range)
        Me.FormatCellsData = FormatCellsData
    End Sub

#Region "SpreadsheetGear Command"


    Public Overrides ReadOnly Property UndoText As String
        Get
            Return My.Resources.Undo_FormatCells
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            ' Same flag set as the merge commands, including the raw value 8, since Execute may
            ' merge or unmerge.
            Return Commands.CommandRangeUndoFlags.Recalc Or Commands.CommandRangeUndoFlags.Values Or CType(8, Commands.CommandRangeUndoFlags)
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        With FormatCellsData

            ' Each attribute is written only when its field differs from its unset marker, so only
            ' what the caller filled in changes.
            If .Numberformat <> "" Then rng.NumberFormat = .Numberformat

            If .HorizontalAlignment <> -3 Then rng.HorizontalAlignment = .HorizontalAlignment
            If .VerticalAlignment <> -3 Then rng.VerticalAlignment = .VerticalAlignment
            ' Tri-state integers go through CBool: -3 skips, 0 gives False, any other value gives
            ' True.
            If .WrapText <> -3 Then rng.WrapText = CBool(.WrapText)
            If .ShrinkToFit <> -3 Then rng.ShrinkToFit = CBool(.ShrinkToFit)

            ' Merging is tried only for one contiguous area of more than one cell. Any exception
            ' from Merge or UnMerge is swallowed so the remaining settings are still applied.
            If rng.AreaCount = 1 AndAlso rng.CellCount > 1 Then
                Try
                    If .MergeCells <> -3 Then
                        ' MergeCells 0 unmerges only when the range is currently merged; any other
                        ' value besides -3 merges.
                        If .MergeCells = 0 AndAlso rng.MergeCells Then
                            rng.UnMerge()
                        ElseIf .MergeCells <> 0 Then
                            rng.Merge()
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If

            ' Orientation uses -100 as its unset marker, not -3.
            If .Orientation <> -100 Then rng.Orientation = .Orientation

            If .FontName <> "" Then rng.Font.Name = .FontName
            If .FontSize <> -3 Then rng.Font.Size = .FontSize
            If .FontBold <> -3 Then rng.Font.Bold = CBool(.FontBold)
            If .FontItalic <> -3 Then rng.Font.Italic = CBool(.FontItalic)
            If .FontStrikeThrough <> -3 Then rng.Font.Strikethrough = CBool(.FontStrikeThrough)
            If .FontUnderline <> -3 Then rng.Font.Underline = .FontUnderline
            If .FontColor <> Nothing Then rng.Font.Color = .FontColor

#Disable Warning BC42016 ' Conversion de 'Integer' en 'Double'.
            If .ColorIndex <> -3 Then rng.Font.ColorIndex = .ColorIndex
#Enable Warning BC42016 ' Conversion de 'Integer' en 'Double'.
            If .Superscript <> -3 Then rng.Font.Superscript = CBool(.Superscript)
            If .Subscript <> -3 Then rng.Font.Subscript = CBool(.Subscript)

            ' Each border entry is applied on its own. An entry with BordersIndex -3 is skipped
            ' whole; within an entry, style, colour and weight are each optional.
            For Each BorderInfoStruc In .BorderInfo
                With BorderInfoStruc
                    If .BordersIndex <> -3 Then
                        If .LineStyle <> -3 Then rng.Borders(.BordersIndex).LineStyle = .LineStyle
                        If .LineColor <> Nothing Then rng.Borders(.BordersIndex).Color = .LineColor
                        If .LineWeight <> -3 Then rng.Borders(.BordersIndex).Weight = .LineWeight
                    End If
                End With

            Next

            ' Pattern and background each have an RGB form and an index form. When both are set,
            ' the index is written second.
            If .PatternStyle <> -3 Then rng.Interior.Pattern = .PatternStyle
            If .PatternColor <> Nothing Then rng.Interior.PatternColor = .PatternColor
            If .PatternColorIndex <> -3 Then rng.Interior.PatternColorIndex = .PatternColorIndex
            If .BackColor <> Nothing Then rng.Interior.Color = .BackColor
            If .BackColorIndex <> -3 Then rng.Interior.ColorIndex = .BackColorIndex

            If .Locked <> -3 Then rng.Locked = CBool(.Locked)
            If .FormulaHidden <> -3 Then rng.FormulaHidden = CBool(.FormulaHidden)
        End With
        Return True
    End Function

#End Region

End Class
