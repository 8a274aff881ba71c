Imports SpreadsheetGear
Imports Ixdaza.CommonApi.BlobManagement

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS

    ''' <summary>
    ''' The technical columns of the expanded sheet of a WBS report (before column 26): the level of
    ''' the row (2), the kind of the row (15, a Rowtype), its outline level kept in the export (17),
    ''' the code of the row in the tree of a call-off contract (18) and the text of its item (25).
    ''' </summary>
    Private Enum ReportColumn
        OutlineLevel_DoNotExport = 2
        SubTotal = 15
        OutlineLevel_Export = 17
        TreeStructure = 18
        ItemText = 25
    End Enum

    ''' <summary>The alignments WriteInDescriptions gives the descriptions of a row.</summary>
    Private Enum ReportColumnAlign
        Left_ = SpreadsheetGear.HAlign.Left
        CenterAcrossColumns = SpreadsheetGear.HAlign.CenterAcrossSelection
    End Enum

    ''' <summary>The fonts of the font image FormatRow gives a row: None leaves the fonts of the row.</summary>
    Private Enum ReportRowColors
        None = 0
    End Enum

    ''' <summary>
    ''' The fields of the condensed columns of the report (the number in row 1 of the column, as
    ''' FillColumnTables reads it into CondensedRefs): 0 item, 1 description, 2 unit, 3 quantity,
    ''' 4 and 5 the cost per unit and the total cost before coefficients, 7 and 8 the selling price
    ''' per unit and the total selling price.
    ''' </summary>
    Private Enum Refs
        ReferenceField = 0
        TextField = 1
        UnitField = 2
        QuantityTotalOrAveraged = 3
        CostPerUnitBeforeCoeff = 4
        TotalCostBeforeCoeff = 5
        LineSellingPricePerUnit = 7
        LineSellingTotalPrice = 8
    End Enum

    Partial Friend Structure PushOnBoQ
        ''' <summary>A row that stands for no row of the BoQ (the empty buffer).</summary>
        Shared ReadOnly NotPushedOnBOQ As PushOnBoQ
    End Structure

    ''' <summary>
    ''' The font of the first cell of a total row (from column 26), as the user has just set it, is
    ''' kept in the font image of the report at the index of its kind of total (12 totals, 13
    ''' totals of the contract, 14 grand total), and saved with the report's profile.
    ''' </summary>
    Private Sub AdaptFontImage(FontImageIdx As Integer, rng As IRange)
        If ReportSettings.FontImage Is Nothing Then ReportSettings.FontImage = New BoQTaskImage
        If ReportSettings.FontImage.BoQTaskBuffer Is Nothing OrElse ReportSettings.FontImage.BoQTaskBuffer.Length <= FontImageIdx Then
            ReportSettings.FontImage.SetSize(FontImageIdx + 1)
        End If
        Dim Cell As IRange = ExpandedWorksheet.Cells(rng.Row, Math.Max(rng.Column, 26))
        With ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx)
            .FontBold = Cell.Font.Bold
            .FontItalic = Cell.Font.Italic
            .FontStrikeThrough = Cell.Font.Strikethrough
            .FontUnderlined = Cell.Font.Underline <> UnderlineStyle.None
            .FontName = Cell.Font.Name
            .FontSize = CInt(Cell.Font.Size)
            .Halign = CType(Cell.HorizontalAlignment, Ixdaza.CommonApi.ColumnHalign)
            .ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(Cell.Font.Color)
            .BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(Cell.Interior.Color)
        End With
        ReportSettings.FontsDefined = True
    End Sub

End Class
End Namespace
