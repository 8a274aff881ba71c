/*
 * Static helpers, mostly extension methods, over Excel interop objects for the add-in that runs
 * inside the host application reached through Globals.ThisAddIn.Application. They read and write
 * single cells, compute range corners, look up or create worksheets by name, copy ranges as links
 * or cell by cell into a row or column, prepare a temporary copy of a workbook, localize formulas
 * and measure a range's position in points. GetCornersOfRange supplies the 1-based inclusive
 * bounds that the copy and measuring code works from. The only shared state is the saved
 * screen-updating flag, so ScreenUpdatingStatusSave must run before ScreenUpdatingStatusRestore.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using log4net;
using Microsoft.Office.Interop.Excel;
using Xl = Microsoft.Office.Interop.Excel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using IXDAZA_VersionInfo;
using SpreadsheetGear;
using static ZenreNex.Global;

namespace ZenreNex
{
    public static class ExcelFeatures
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Screen-updating value captured by ScreenUpdatingStatusSave and written back by
        /// ScreenUpdatingStatusRestore. Only one level is kept, so a second save before a restore
        /// overwrites the first saved value.
        /// </summary>
        private static bool oldScreenUpdatingStatus;
        private static bool curScreenUpdatingStatus;

        /// <summary>
        /// Remembers the application's current ScreenUpdating value, then applies Status. Pair each
        /// call with ScreenUpdatingStatusRestore.
        /// </summary>
        public static void ScreenUpdatingStatusSave(bool Status)
        {
            oldScreenUpdatingStatus = Globals.ThisAddIn.Application.ScreenUpdating;
            curScreenUpdatingStatus = Status;
            Globals.ThisAddIn.Application.ScreenUpdating = Status;
        }

        public static void ScreenUpdatingStatusRestore()
        {
            curScreenUpdatingStatus = oldScreenUpdatingStatus;
            Globals.ThisAddIn.Application.ScreenUpdating = oldScreenUpdatingStatus;
        }

        #region "Cell Object"

        /// <summary>
        /// Snapshot of one cell's properties, used to move a cell's content and alignment from one
        /// place to another. Text is never filled by ToCellObject.
        /// </summary>
        public class CellObject
        {
            public object Value;
            public object Formula;
            public object Format;
            public object Style;
            public object Text;
            public object HorizontalAlignment;
            public object VerticalAlignment;
        }

        /// <summary>
        /// Returns null for any range wider or taller than one cell. Format holds the displayed
        /// format object, which FromCellObject does not write back.
        /// </summary>
        public static CellObject ToCellObject(this Xl.Range Cell)
        {
            if ((Cell.Rows.Count > 1) || (Cell.Columns.Count > 1))
                return null;

            return new CellObject()
            {
                Format = Cell.DisplayFormat,
                Value = Cell.Value,
                Style = Cell.Style,
                Formula = Cell.Formula,
                HorizontalAlignment = Cell.HorizontalAlignment,
                VerticalAlignment = Cell.VerticalAlignment
            };
        }

        /// <summary>
        /// Applies the formula, value, style and both alignments of a snapshot to a single cell, in
        /// that order. A multi-cell target is left untouched.
        /// </summary>
        public static void FromCellObject(this Xl.Range Cell, CellObject Object)
        {
            if ((Cell.Rows.Count > 1) || (Cell.Columns.Count > 1))
                return;

            Cell.Formula = Object.Formula;
            Cell.Value = Object.Value;
            Cell.Style = Object.Style;
            Cell.HorizontalAlignment = Object.HorizontalAlignment;
            Cell.VerticalAlignment = Object.VerticalAlignment;
        }

        #endregion

        #region "Range"

        /// <summary>
        /// Resets wrapping, orientation, indent, shrink and reading order, and unmerges the range
        /// first, so a range that is already merged can be merged again. The whole range then
        /// becomes one centered cell.
        /// </summary>
        public static void MergeAndCenter(Xl.Range Range)
        {
            Range.WrapText = false;
            Range.Orientation = 0;
            Range.AddIndent = false;
            Range.IndentLevel = 0;
            Range.ShrinkToFit = false;
            Range.ReadingOrder = (int)Xl.Constants.xlContext;
            Range.MergeCells = false;
            Range.Merge();
            Range.HorizontalAlignment = XlHAlign.xlHAlignCenter;
            Range.VerticalAlignment = XlVAlign.xlVAlignCenter;
        }

        /// <summary>
        /// The xlCellTypeLastCell lookup covers the used area of the whole sheet, so the row is the
        /// sheet's last used row while the column is the range's first column.
        /// </summary>
        public static Xl.Range FindLastOccupiedCellInRange(Xl.Range whereToSearch)
        {
            int lastRow = whereToSearch.SpecialCells(XlCellType.xlCellTypeLastCell, Type.Missing).Row;

            return whereToSearch.Worksheet.Cells[lastRow, whereToSearch.Column];
        }

        /// <summary>
        /// columnIndex is a zero-based offset from the range's first column. For example, B2:D10
        /// with columnIndex 1 gives C2:C10. Only when withoutControl is false does an offset past
        /// the last column return null; otherwise a column outside the range is returned.
        /// </summary>
        public static Xl.Range RangeToSingleColumnRange(this Xl.Range whereToSearch, int columnIndex, bool withoutControl = true)
        {
            int _topRow = whereToSearch.Row;
            int _BottomRow = _topRow + whereToSearch.Rows.Count - 1;
            int _StartCol = whereToSearch.Column;
            int _endCol = _StartCol + whereToSearch.Columns.Count - 1;

            _StartCol = _StartCol + columnIndex;
            if (!withoutControl && (_StartCol > _endCol))
                return null;

            return whereToSearch.Worksheet.Range[whereToSearch.Worksheet.Cells[_topRow, _StartCol], whereToSearch.Worksheet.Cells[_BottomRow, _StartCol]];
        }

        /// <summary>
        /// Matches the whole cell content, searches by rows and is case-sensitive. Find returns
        /// null when nothing matches.
        /// </summary>
        public static Xl.Range FindTextInRange(this Xl.Range whereToSearch, string textToSearch, Microsoft.Office.Interop.Excel.XlFindLookIn LookIn = XlFindLookIn.xlValues)
        {
            return whereToSearch.Find(textToSearch, Type.Missing, LookIn, XlLookAt.xlWhole, XlSearchOrder.xlByRows, XlSearchDirection.xlNext, true, Type.Missing, Type.Missing);
        }

        #endregion
        
        #region "Sheet"

        /// <summary>
        /// Returns the 1-based worksheet index, or -1 when no name matches. The name comparison is
        /// an exact ordinal string comparison.
        /// </summary>
        public static int SheetExists(this Xl.Workbook wbk, string sheetName, bool selectIfFound=false)
        {
            for (int i = 1; i <= wbk.Worksheets.Count; i++)
            {
                if (((Xl.Worksheet)wbk.Worksheets[i]).Name == sheetName)
                {
                    if (selectIfFound)
                        ((Xl.Worksheet)wbk.Worksheets[i]).Select();
                    
                    return i;
                }
            }

            return -1;
        }
        
        /// <summary>
        /// True when every requested name is among the workbook's worksheet names. Duplicates in
        /// sheetNames collapse, and an empty array gives true.
        /// </summary>
        public static bool SheetsExists(Xl.Workbook wbk, string[] sheetNames)
        {
            HashSet<string> _expectedSheets = new HashSet<string>(sheetNames);
            
            HashSet<string> foundSheets = new HashSet<string>();

            for (int i = 1; i <= wbk.Worksheets.Count; i++)
                foundSheets.Add(((Xl.Worksheet)wbk.Worksheets[i]).Name);
            
            return _expectedSheets.IsSubsetOf(foundSheets);
        }

        /// <summary>
        /// Returns the index of the named sheet, creating it first if absent.
        /// </summary>
        public static int SheetCheckAndCreate(this Xl.Workbook wbk, string sheetName)
        {
            Xl.Worksheet oldSelectedWorkSheet = null;
            int returnIndex = ExcelFeatures.SheetExists(wbk, sheetName);

            if (returnIndex == -1)
            {
                // Adding a sheet makes it the active one, so the previously active sheet is kept
                // in order to reactivate it afterwards.
                oldSelectedWorkSheet = (Xl.Worksheet)wbk.ActiveSheet;

                Xl.Worksheet newSheet;
                newSheet = wbk.Sheets.Add(After: wbk.Sheets[wbk.Sheets.Count]);
                newSheet.Name = sheetName;
                // The parameter sheet is made very hidden, so users cannot unhide it from the UI,
                // unless the add-in runs from the IDE.
                if (!Globals.ThisAddIn.IsRunFromIDE && (sheetName == Global.QDVXLS_ParamSheetName))
                    newSheet.Visible = XlSheetVisibility.xlSheetVeryHidden;

                // The index is looked up again after the add, so the value returned is the new
                // sheet's real position.
                returnIndex = ExcelFeatures.SheetExists(wbk, sheetName);
                if (oldSelectedWorkSheet != null)
                    oldSelectedWorkSheet.Activate();
            }

            return returnIndex;
        }

        public static bool SheetIsEmpty(Xl.Worksheet ws)
        {
            Xl.Range excelRng = ws.Cells;
            if (excelRng == null)
                return true;

            if (excelRng.Columns.Count == 0)
                return true;

            if (excelRng.Rows.Count == 0)
                return true;

            // An empty sheet reports a one-cell used range, so a single cell holding null or an
            // empty string counts as empty. One cell with content, or any larger used range, gives
            // false.
            excelRng = ws.UsedRange;
            if (excelRng.Count == 1)
                return (excelRng.Value == null) || ((excelRng.Value2 as string) == "");

            return false;
        }

        /// <summary>
        /// Returns null when the workbook has no sheet with that name.
        /// </summary>
        public static Xl.Worksheet GetWorksheet(this Xl.Workbook Wb, string SheetName)
        {
            int r = ExcelFeatures.SheetExists(Wb, SheetName);

            if (r == -1)
                return null;

            return Wb.Worksheets[r];
        }

        #endregion

        #region "Copy range"

        /// <summary>
        /// Writes each non-empty source cell to the destination either as a link formula or as a
        /// value, optionally followed by pasting formats. Returns false, before writing anything,
        /// when the two ranges' shapes match neither directly nor transposed.
        /// </summary>
        public static bool CopyRangeWithLinkAndFormat(Xl.Range From, Xl.Range To, bool AsFormulas = true, bool WithFormat = false, bool WithWidths = false)
        {
            bool simpleCopy = false;
            bool singleRow = false;

            // Source coords
            var (sourceTopRow, sourceStartCol, sourceBottomRow, sourceEndCol) = ExcelFeatures.GetCornersOfRange(From);

            // Dest coords
            var (destTopRow, destStartCol, destBottomRow, destEndCol) = ExcelFeatures.GetCornersOfRange(To);

            // Need same size
            if (((sourceBottomRow - sourceTopRow) == (destEndCol - destStartCol)) && ((destBottomRow - destTopRow) == (sourceEndCol - sourceStartCol)) && ((sourceBottomRow - sourceTopRow) != (sourceEndCol - sourceStartCol)))
            {
                simpleCopy = true;

            }
            else
            {
                // Otherwise both spans must match exactly.
                if ((destBottomRow - destTopRow) != (sourceBottomRow - sourceTopRow))
                    return false;
                if ((destEndCol - destStartCol) != (sourceEndCol - sourceStartCol))
                    return false;
            }

            if ((sourceEndCol - sourceStartCol) == 1)
                singleRow = true;

            // In these loops c walks rows and r walks columns.
            for (int c = sourceTopRow; c <= sourceBottomRow; c++)
            {
                for (int r = sourceStartCol; r <= sourceEndCol; r++)
                {
                    if (From.Worksheet.Cells[c, r].Value != null)
                    {
                        if (AsFormulas == true)
                        {
                            string SheetNameFrom = From.Worksheet.Name;
                            // Address receives the row and column numbers as its absolute flags;
                            // any nonzero number gives an absolute reference such as $A$1.
                            string CellNameFrom = From.Worksheet.Cells[c, r].Address[c, r];

                            if (simpleCopy)
                            {
                                // In the transposed case the order is reversed. Tracing A1:C1 into
                                // E1:E3: A1 (c=1, r=1) goes to row 3 - 0 = 3, column E, and C1
                                // goes to E1. The sheet name is quoted, with apostrophes doubled.
                                To.Worksheet.Cells[(destBottomRow - (r - sourceStartCol)), ((c - sourceTopRow) + destStartCol)].Formula = "='" + SheetNameFrom.Replace("'", "''") + "'!" + CellNameFrom;
                            }
                            else
                            {
                                To.Worksheet.Cells[(destTopRow + (c - sourceTopRow)), (destStartCol + (r - sourceStartCol))].Formula = "='" + SheetNameFrom.Replace("'", "''") + "'!" + CellNameFrom;
                            }
                        }
                        else
                        {
                            // The value branch uses the source coordinates on the destination
                            // sheet, not the destination offsets.
                            To.Worksheet.Cells[c, r].Value = From.Worksheet.Cells[c, r].Value;
                        }
                    }
                }
            }

            if (WithFormat)
            {
                // Formats pass through the clipboard, which is cleared after each paste.
                if (!simpleCopy)
                {
                    From.Copy();
                    if (WithWidths)
                    {
                        To.PasteSpecial(XlPasteType.xlPasteFormats);
                        To.PasteSpecial(XlPasteType.xlPasteColumnWidths);
                    }
                    else
                    {
                        To.PasteSpecial(XlPasteType.xlPasteFormats);
                    }
                    System.Windows.Forms.Clipboard.Clear();
                }
                else
                {
                    From.Copy();
                    // The fourth argument of PasteSpecial is Transpose, so the formats follow the
                    // transposed layout.
                    To.PasteSpecial(XlPasteType.xlPasteFormats, XlPasteSpecialOperation.xlPasteSpecialOperationNone, true, true);
                    System.Windows.Forms.Clipboard.Clear();

                    // singleRow is set when the source spans exactly two columns (end minus start
                    // is 1). Then the source column width is applied as the destination row
                    // height.
                    if (singleRow)
                    {
                        var r = From.EntireColumn.Width;
                        To.EntireRow.RowHeight = r;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Returns 1-based inclusive bounds. For example, B2:D5 gives (2, 2, 5, 4).
        /// </summary>
        public static (int topRow, int startCol, int bottomRow, int endCol) GetCornersOfRange(this Xl.Range range)
        {
            int topRow = range.Row;
            int startCol = range.Column;
            int bottomRow = topRow + range.Rows.Count - 1;
            int endCol = startCol + range.Columns.Count - 1;
            
            return (topRow, startCol, bottomRow, endCol);
        }

        /// <summary>
        /// Copies a one-row source into a column, or a one-column source into a row, cell by cell
        /// through CellObject. Any other shape returns false.
        /// </summary>
        public static bool CopyRangeWithTranslation(this Xl.Range From, Xl.Range To, List<int> IndexToCopy = null, int SpaceFactor = 0)
        {
            bool colSameSize;
            bool rowDisjunctive;

            // Source coords
            var (sourceTopRow, sourceStartCol, sourceBottomRow, sourceEndCol) = ExcelFeatures.GetCornersOfRange(From);

            // Dest coords
            var (destTopRow, destStartCol, destBottomRow, destEndCol) = ExcelFeatures.GetCornersOfRange(To);


            // colSameSize means the source is a single row, which is walked by column and written
            // downward. rowDisjunctive means a single column, walked by row and written rightward.
            // A single cell sets both, so only that one cell is copied.
            colSameSize = ((sourceBottomRow - sourceTopRow) == 0);
            rowDisjunctive = ((sourceEndCol - sourceStartCol) == 0);


            if (!colSameSize && !rowDisjunctive)
                // force in line source and dest ranges...
                return false;


            var SourceWs = From.Worksheet;
            var DestWs = To.Worksheet;

            int row = sourceTopRow;
            int col = sourceStartCol;

            while (!((colSameSize && (col > sourceEndCol)) || (rowDisjunctive && (row > sourceBottomRow))))
            {
                // IndexToCopy holds absolute sheet column numbers for a row source, or row numbers
                // for a column source; null copies every cell. Skipped cells leave no gap in the
                // destination.
                if ((IndexToCopy == null) || (colSameSize && IndexToCopy.Contains(col)) || (rowDisjunctive && IndexToCopy.Contains(row)))
                {
                    var sourceCell = ((Xl.Range)SourceWs.Cells[row, col]).ToCellObject();
                    ((Xl.Range)DestWs.Cells[destTopRow, destStartCol]).FromCellObject(sourceCell);
                    // The destination moves by 1 + SpaceFactor per copied cell. For example, A1:C1
                    // to E5 with SpaceFactor 1 writes E5, E7 and E9.
                    if (colSameSize)
                        destTopRow += 1 + SpaceFactor;
                    if (rowDisjunctive)
                        destStartCol += 1 + SpaceFactor;
                }

                if (colSameSize)
                    col++;
                if (rowDisjunctive)
                    row++;
            }

            return true;
        }
        #endregion
        #region "Cell Value"

        /// <summary>
        /// Row and Col are 1-based. The written cell is returned so the caller can keep formatting
        /// it.
        /// </summary>
        public static Xl.Range SetValue(this Xl.Worksheet sh, int Row, int Col, object Value)
        {
            Xl.Range r = sh.Cells[Row, Col];
            r.Value = Value;
            return r;
        }

        public static object GetValue(this Xl.Worksheet sh,  int Row, int Col)
        {
            return sh.Cells[Row, Col].Value;
        }

        /// <summary>
        /// Any failure while getting the cell or assigning the formula, such as an R1C1 formula
        /// Excel rejects, returns null instead of throwing.
        /// </summary>
        public static Xl.Range SetFormulaR1C1(this Xl.Worksheet sh, int Row, int Col, string Formula)
        {
            try
            {
                Xl.Range r = sh.Cells[Row, Col];
                r.FormulaR1C1 = Formula;
                return r;
            }
            catch
            {
                return null;
            }
        }

        public static Xl.Range SetFormula(this Xl.Worksheet sh, int Row, int Col, string Formula)
        {
            Xl.Range r = sh.Cells[Row, Col];
            r.Formula = Formula;
            return r;
        }

        /// <summary>
        /// Last column of the range, inclusive; for example, B2:D5 gives 4.
        /// </summary>
        public static int LastColumn(this Xl.Range Rng)
        {
            return Rng.Column + Rng.Columns.Count - 1;
        }

        public static int LastRow(this Xl.Range Rng)
        {
            return Rng.Row + Rng.Rows.Count - 1;
        }

        #endregion

        #region "Get range"

        /// <summary>
        /// Builds the rectangle between two 1-based corner cells on the same sheet.
        /// </summary>
        public static Xl.Range GetRange(this Xl.Worksheet sh, int rowFirst, int colFirst, int rowLast, int colLast)
        {
            return sh.Range[sh.Cells[rowFirst, colFirst], sh.Cells[rowLast, colLast]];
        }

        /// <summary>
        /// Resolves text such as "Sheet1!B2:C4", or just "B2:C4" on the active sheet, against the
        /// active workbook. Returns null for an unknown sheet, an invalid range, a null address or
        /// any other error.
        /// </summary>
        public static Xl.Range GetRange(string RangeAddress)
        {
            string SheetName = "";
            string RangeName = "";

            Xl.Worksheet sh = null;
            Xl.Range r = null;

            try
            {
                string[] r2 = RangeAddress.Split('!');

                // Text containing more than one '!' matches none of these cases. Both names then
                // stay empty, the active sheet is used and the empty range name yields null.
                if (r2.Length == 2)
                {
                    SheetName = r2[0];
                    RangeName = r2[1];
                }
                if (r2.Length == 1)
                {
                    RangeName = r2[0];
                }
                if (r2.Length == 0)
                {
                    return null;
                }

                if (string.IsNullOrEmpty(SheetName))
                {
                    sh = Globals.ThisAddIn.Application.ActiveSheet;
                }
                else
                {
                    // The sheet part is compared exactly, so surrounding quotes such as 'My Sheet'
                    // are not stripped and find no sheet.
                    int _index = ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, SheetName);

                    if (_index == -1)
                        return null;
                    
                    sh = Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets[_index];
                }

                try
                {
                    if (sh != null)
                    {
                        r = sh.Range[RangeName];
                    }
                }
                catch
                {
                    r = null;
                }

                return r;
            }
            catch
            {
                return null;
            }
            finally
            {
                if (sh != null)
                {
                    // Only the worksheet wrapper is released here; the returned range is left to
                    // the caller.
                    Marshal.FinalReleaseComObject(sh);
                }
            }
        }

        #endregion

        #region "Copy"

        /// <summary>
        /// Copies the workbook file to a temporary path and opens that copy read-only, so the
        /// source file stays untouched. All external Excel links are broken, and in the requested
        /// sheets every formula referring to another sheet of the workbook is replaced by its
        /// current value. The open temporary workbook is returned and the caller owns it. Any error
        /// is logged and gives null.
        /// </summary>
        public static Xl.Workbook PrepareWorkbookForExternalCopy(string wbName, string[] sheetNames)
        {
            try
            {
                string wbkTemp = Path.GetTempFileName();
                File.Copy(wbName, wbkTemp, true);

                Xl.Workbook wb = Globals.ThisAddIn.Application.Workbooks.Open(wbkTemp, true, true);

                // lists used
                List<string> sheetExcludedList = new List<string>();
                List<string> sheetIncludedList = new List<string>(sheetNames);

                // exclude sheet not used
                for (int i = 1; i <= wb.Sheets.Count; i++)
                {
                    // Excluded sheets are only listed here; they remain in the workbook.
                    if (!((ICollection<string>)sheetIncludedList).Contains(wb.Sheets[i].Name))
                        sheetExcludedList.Add(wb.Sheets[i].Name);
                }

                var links = wb.LinkSources(XlLinkType.xlLinkTypeExcelLinks);
                if (links != null)
                {
                    // LinkSources returns a 1-based array, hence indices 1 to Length.
                    Array linkArray = (Array)links;
                    for (int i = 1; i < linkArray.Length + 1; i++)
                    {
                        string link = linkArray.GetValue(i).ToString();
                        // Break links
                        wb.BreakLink(link, XlLinkType.xlLinkTypeExcelLinks);
                        Console.WriteLine(link);
                    }
                }

                // Manage formulas only for the needed sheets
                foreach(var sheet in sheetNames)
                {
                    Xl.Range f = wb.Sheets[sheet].UsedRange;
                    var (f_fistRow, f_firstCol, f_lastRow, f_lastCol) = ExcelFeatures.GetCornersOfRange(f);

                    // A one-cell used range is skipped, because its Formula is then a single value
                    // rather than a 2-D array.
                    if ((f_fistRow != f_lastRow) || (f_firstCol != f_lastCol))
                    {
                        var ff = f.Formula;
                        dynamic _f = f.Value;

                        for (int i = 1; i <= f_lastRow - f_fistRow + 1; i++)
                        {
                            for (int j = 1; j <= f_lastCol - f_firstCol + 1; j++)
                            {
                                string item = (string)ff[i, j];

                                // The text is checked for both the quoted and unquoted forms of
                                // each excluded name. The first match swaps the formula for the
                                // cached value at the same position in the Value array.
                                if (item.StartsWith("=") && (item.Contains("!")))
                                {
                                    // Replace references to excluded sheets by their values...
                                    foreach(var sExcluded in sheetExcludedList)
                                        if (item.Contains("'" + sExcluded + "'!") || item.Contains(sExcluded + "!"))
                                        {
                                            ff[i, j] = _f[i, j];
                                            break;
                                        }
                                }
                            }
                        }

                        // restore
                        f.Formula = ff;
                    }
                }

                return wb;
            }
            catch (Exception ex)
            {
                log.Error("Error when importing an external worksheet", ex);
                return null;
            }
        }

        #endregion

        #region "Formula"

        /// <summary>
        /// Converts a formula from Excel's invariant form to the user's locale form, with local
        /// function names and separators, by using A1 as scratch space. A1's previous formula is
        /// written back afterwards. Any failure is swallowed and the result gathered so far,
        /// initially empty, is returned.
        /// </summary>
        public static string GetLocalizedFormula(this Xl.Worksheet sh, string formula)
        {
            string tempFormula = "";
            string tempFormulaLocal = "";

            try
            {
                Xl.Range c = sh.Range["A1"];
                tempFormula = c.Formula;
                c.Formula = formula;
                tempFormulaLocal = c.FormulaLocal;
                c.Formula = tempFormula;
                if (c != null)
                    Marshal.FinalReleaseComObject(c);
            }
            catch
            {
            }
            return tempFormulaLocal;
        }

        #endregion

        #region "Images"

        /// <summary>
        /// Returns the range's offset from the top-left of the sheet and its size, in points.
        /// Hidden rows and columns have zero size, so they add nothing to the offset.
        /// </summary>
        public static System.Drawing.RectangleF GetRangeRectangle(this Xl.Worksheet sh, Xl.Range range)
        {
            float range_left = 0;
            float range_top = 0;
            float range_Width = 0;
            float range_Height = 0;
            Xl.Range cell1 = null;
            Xl.Range afterHiddenRows = null;
            Xl.Range cell = null;

            var (topRow, leftCol, bottomRow, rightCol) = ExcelFeatures.GetCornersOfRange(range);

            try
            {
                // When neither row 1 nor column 1 is involved, one block from A1 up to the cell
                // diagonally above-left gives both offsets. For example, C3 with two 48-point
                // columns and two 15-point rows gives left 96 and top 30.
                if ((topRow != 1) && (leftCol != 1))
                {
                    cell1 = sh.Cells[1, 1];
                    afterHiddenRows = sh.Cells[Math.Max(topRow-1, 1), Math.Max(leftCol-1, 1)];

                    cell = sh.Range[cell1, afterHiddenRows];
                    range_left = (float)cell.Width;
                    range_top = (float)cell.Height;
                }
                else if ((topRow != 1) || (leftCol != 1))
                {
                    if (leftCol != 1)
                    {
                        cell1 = sh.Cells[1, 1];
                        afterHiddenRows = sh.Cells[1, Math.Max(leftCol - 1, 1)];

                        cell = sh.Range[cell1, afterHiddenRows];
                        range_left = (float)cell.Width;
                    }
                    if (topRow != 1)
                    {
                        cell1 = sh.Cells[1, 1];
                        afterHiddenRows = sh.Cells[Math.Max(topRow - 1, 1), 1];

                        cell = sh.Range[cell1, afterHiddenRows];
                        range_top = (float)cell.Height;
                    }
                }

                range_Width = (float)range.Width;
                range_Height = (float)range.Height;
                return new RectangleF(range_left, range_top, range_Width, range_Height);
            }
            catch
            {
                // On a COM error, whatever values were measured so far are returned, with the rest
                // left at 0.
                return new RectangleF(range_left, range_top, range_Width, range_Height);
            }
            finally
            {
                if (cell1 != null)
                {
                    Marshal.FinalReleaseComObject(cell1);
                }

                if (afterHiddenRows != null)
                {
                    Marshal.FinalReleaseComObject(afterHiddenRows);
                }

                if (cell != null)
                {
                    Marshal.FinalReleaseComObject(cell);
                }
            }
        }

        #endregion

        #region "Freeze Panes"

        /// <summary>
        /// FreezePanes applies to the active window, so the target sheet is activated first with
        /// screen updating off, and the previously active sheet and screen-updating value are
        /// restored afterwards. For C5 the split falls after column 3 and row 5, or after column 2
        /// and row 4 when RangeIsIncluded is true.
        /// </summary>
        public static void FreezePane(this Xl.Range Range, bool RangeIsIncluded = false)
        {
            bool originalScreenUpdatingStat = Globals.ThisAddIn.Application.ScreenUpdating;
            Xl.Worksheet shfrom = Range.Worksheet;

            Xl.Worksheet shfromOld = (Xl.Worksheet)Globals.ThisAddIn.Application.ActiveSheet;

            // to should activate it....
            Globals.ThisAddIn.Application.ScreenUpdating = false;

            shfrom.Activate();
            shfrom.Application.ActiveWindow.SplitColumn = Range.Column - (RangeIsIncluded ? 1 : 0);
            shfrom.Application.ActiveWindow.SplitRow = Range.Row - (RangeIsIncluded ? 1 : 0);
            shfrom.Application.ActiveWindow.FreezePanes = true;

            shfromOld.Activate();

            Globals.ThisAddIn.Application.ScreenUpdating = originalScreenUpdatingStat;
        }

        #endregion

        #region "Special Cells"

        /// <summary>
        /// Returns every formula cell on the sheet, whatever the type of its result. Excel raises
        /// an error instead of returning a range when the sheet has no formulas.
        /// </summary>
        public static Xl.Range SelectAllFormulas(this Xl.Worksheet sh)
        {
            return sh.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeFormulas, (XlSpecialCellsValue.xlNumbers | XlSpecialCellsValue.xlTextValues | XlSpecialCellsValue.xlLogical | XlSpecialCellsValue.xlErrors));
        }

        #endregion
    }
}
