// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
using SpreadsheetGear.Internal;
namespace SpreadsheetGear
{
    public enum Calculation { Automatic, Manual, SemiAutomatic }

    /// <summary>File kinds. Callers also pass numbers: 2 is the .xlsx workbook (037 frmSummary saves "CType(2, FileFormat)" as .xlsx).</summary>
    public enum FileFormat { SpreadsheetGear2012 = 0, Excel8 = 1, XLS97 = Excel8, OpenXMLWorkbook = 2, Xlsx = OpenXMLWorkbook, XLSX = OpenXMLWorkbook, OpenXMLWorkbookMacroEnabled = 3, CSV = 4, UnicodeText = 5 }

    public enum SheetVisibility { Visible, Hidden, VeryHidden }

    public enum SheetType { Worksheet, Chart, DialogSheet }

    public enum ValueType { Empty, Number, Text, Logical, Error }

    /// <summary>Error values; the numbers are the codes files use.</summary>
    public enum ValueError { Null = 0x00, Div0 = 0x07, Value = 0x0F, Ref = 0x17, Name = 0x1D, Num = 0x24, NA = 0x2A }

    public enum PasteType { All, AllExceptBorders, AllMergingConditionalFormats, AllUsingSourceTheme, ColumnWidths, Comments, Formats, Formulas, FormulasAndNumberFormats, Validation, ValidationLists, Values, ValuesAndNumberFormats, PasteAll = All, PasteFormats = Formats, PasteValues = Values }

    public enum PasteOperation { None, Add, Subtract, Multiply, Divide, PasteNone = None }

    public enum HAlign { General, Left, Center, Right, Fill, Justify, CenterAcrossSelection, Distributed }

    public enum VAlign { Top, Center, Bottom, Justify, Distributed }

    /// <summary>Line styles; Thin and Medium, as some callers write them, set a continuous line of that weight.</summary>
    public enum LineStyle { None, Continuous, Dash, DashDot, DashDotDot, Dot, Double, SlantDashDot, Continous = Continuous, Thin, Medium }

    public enum BorderWeight { Hairline, Thin, Medium, Thick }

    public enum BordersIndex { DiagonalDown, DiagonalUp, EdgeLeft, EdgeTop, EdgeBottom, EdgeRight, InsideVertical, InsideHorizontal }

    public enum Pattern { None, Solid, Gray50, Gray75, Gray25, Horizontal, Vertical, Down, Up, Checker, SemiGray75, LightHorizontal, LightVertical, LightDown, LightUp, Grid, CrissCross, Gray16, Gray8,
        // The same patterns under the names of the pattern pickers.
        HorizontalStripe = Horizontal, VerticalStripe = Vertical, ReverseDiagonalStripe = Down, DiagonalStripe = Up,
        DiagonalCrosshatch = Checker, ThickDiagonalCrosshatch = SemiGray75, ThinHorizontalStripe = LightHorizontal,
        ThinVerticalStripe = LightVertical, ThinReverseDiagonalStripe = LightDown, ThinDiagonalStripe = LightUp,
        ThinHorizontalCrosshatch = Grid, ThinDiagonalCrosshatch = CrissCross }

    public enum UnderlineStyle { None, Single, Double, SingleAccounting, DoubleAccounting }

    public enum ReadingOrder { Context, LeftToRight, RightToLeft }

    public enum SortOrder { None, Ascending, Descending }

    public enum SortOrientation { Rows, Columns }

    public enum SortDataOption { Normal, TextAsNumbers, TextAsNumber = TextAsNumbers }

    public enum InsertShiftDirection { Down, Right }

    public enum DeleteShiftDirection { Up, Left }

    public enum ReferenceStyle { A1 = 1, R1C1 = 2 }

    public enum SearchOrder { ByRows, ByColumns }

    public enum SearchDirection { Next, Previous }

    public enum FindLookIn { Formulas, Values, Comments }

    public enum LookAt { Part, Whole }

    public enum Direction { Up, Down, ToLeft, ToRight }

    public enum SpecialCellType { AllFormatConditions, Blanks, Constants, Formulas, LastCell, Visible }

    public enum NumberFormatType { None, General, Number, Currency, Date, Time, DateTime, Percent, Fraction, Scientific, Text }

    public enum SummaryRow { Below, Above, None }

    public enum SummaryColumn { Right, Left }

    public enum PageOrientation { Portrait, Landscape }

    public enum PageBreak { None, Manual, Automatic }

    /// <summary>
    /// Only five paper sizes exist in this stub, numbered as in Excel's page setup codes, whereas
    /// the library's enum also names the other sizes Excel offers, such as Tabloid, Executive and
    /// the B sizes.
    /// </summary>
    public enum PaperSize { Letter = 1, Legal = 5, A3 = 8, A4 = 9, A5 = 11 }

    public enum WindowPane { TopLeft, TopRight, BottomLeft, BottomRight }

    public enum SelectionType { Normal, Stream }

    public enum ValidationType { InputOnly, WholeNumber, Decimal, List, Date, Time, TextLength, Custom }

    public enum ValidationOperator { None, Between, NotBetween, Equal, NotEqual, Greater, Less, GreaterEqual, LessEqual }

    public enum ValidationAlertStyle { Stop, Warning, Information }

    public enum XlColorIndex { xlColorIndexAutomatic = -4105, xlColorIndexNone = -4142 }
}
