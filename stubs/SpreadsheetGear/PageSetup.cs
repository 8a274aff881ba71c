// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Page setup of a worksheet, kept in the NPOI sheet's print setup where NPOI has a place for it.
using System;
using NPOI.SS.UserModel;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    /// <summary>Something that can be printed: a worksheet, a range or a workbook.</summary>
    public interface IPrintable { }

    public interface IPageSetup
    {
        string PrintArea { get; set; }
        string PrintTitleRows { get; set; }
        string PrintTitleColumns { get; set; }
        PageOrientation Orientation { get; set; }
        PaperSize PaperSize { get; set; }
        bool FitToPages { get; set; }
        int FitToPagesWide { get; set; }
        int FitToPagesTall { get; set; }
        int Zoom { get; set; }
        bool PrintGridlines { get; set; }
        bool BlackAndWhite { get; set; }
        bool CenterHorizontally { get; set; }
        bool CenterVertically { get; set; }
        double LeftMargin { get; set; }
        double RightMargin { get; set; }
        double TopMargin { get; set; }
        double BottomMargin { get; set; }
        double HeaderMargin { get; set; }
        double FooterMargin { get; set; }
        string LeftHeader { get; set; }
        string CenterHeader { get; set; }
        string RightHeader { get; set; }
        string LeftFooter { get; set; }
        string CenterFooter { get; set; }
        string RightFooter { get; set; }
    }
}

namespace SpreadsheetGear.Internal
{
    /// <summary>Margins are in points (NPOI keeps inches).</summary>
    internal sealed class PageSetup : IPageSetup
    {
        readonly Worksheet ws;
        public PageSetup(Worksheet ws) { this.ws = ws; }
        NPOI.SS.UserModel.ISheet S => ws.Sheet;
        IPrintSetup P => ws.Sheet.PrintSetup;

        public string PrintArea
        {
            get
            {
                string area = ws.Owner.Book.GetPrintArea(ws.Index);
                if (string.IsNullOrEmpty(area)) return "";
                Ref.SplitSheet(area, out string rest);
                return rest;
            }
            set
            {
                if (string.IsNullOrEmpty(value)) ws.Owner.Book.RemovePrintArea(ws.Index);
                else
                {
                    Ref.SplitSheet(value, out string rest);
                    ws.Owner.Book.SetPrintArea(ws.Index, rest);
                }
            }
        }

        public string PrintTitleRows
        {
            get { var r = S.RepeatingRows; return r == null ? "" : "$" + (r.FirstRow + 1) + ":$" + (r.LastRow + 1); }
            set
            {
                if (string.IsNullOrEmpty(value)) { S.RepeatingRows = null; return; }
                Ref.SplitSheet(value, out string rest);
                if (Ref.TryParseArea(rest, out var a)) S.RepeatingRows = new NPOI.SS.Util.CellRangeAddress(a.Row1, a.Row2, -1, -1);
            }
        }

        public string PrintTitleColumns
        {
            get { var r = S.RepeatingColumns; return r == null ? "" : "$" + Ref.ColumnLetters(r.FirstColumn) + ":$" + Ref.ColumnLetters(r.LastColumn); }
            set
            {
                if (string.IsNullOrEmpty(value)) { S.RepeatingColumns = null; return; }
                Ref.SplitSheet(value, out string rest);
                if (Ref.TryParseArea(rest, out var a)) S.RepeatingColumns = new NPOI.SS.Util.CellRangeAddress(-1, -1, a.Col1, a.Col2);
            }
        }

        public PageOrientation Orientation { get => P.Landscape ? PageOrientation.Landscape : PageOrientation.Portrait; set => P.Landscape = value == PageOrientation.Landscape; }
        public PaperSize PaperSize { get => P.PaperSize == 0 ? PaperSize.A4 : (PaperSize)P.PaperSize; set => P.PaperSize = (short)value; }
        public bool FitToPages { get => S.FitToPage; set => S.FitToPage = value; }
        public int FitToPagesWide { get => P.FitWidth; set => P.FitWidth = (short)value; }
        public int FitToPagesTall { get => P.FitHeight; set => P.FitHeight = (short)value; }
        public int Zoom { get => P.Scale == 0 ? 100 : P.Scale; set => P.Scale = (short)Math.Max(10, Math.Min(400, value)); }
        public bool PrintGridlines { get => S.IsPrintGridlines; set => S.IsPrintGridlines = value; }
        public bool BlackAndWhite { get => P.NoColor; set => P.NoColor = value; }
        public bool CenterHorizontally { get => S.HorizontallyCenter; set => S.HorizontallyCenter = value; }
        public bool CenterVertically { get => S.VerticallyCenter; set => S.VerticallyCenter = value; }
        public double LeftMargin { get => S.GetMargin(MarginType.LeftMargin) * 72; set => S.SetMargin(MarginType.LeftMargin, value / 72); }
        public double RightMargin { get => S.GetMargin(MarginType.RightMargin) * 72; set => S.SetMargin(MarginType.RightMargin, value / 72); }
        public double TopMargin { get => S.GetMargin(MarginType.TopMargin) * 72; set => S.SetMargin(MarginType.TopMargin, value / 72); }
        public double BottomMargin { get => S.GetMargin(MarginType.BottomMargin) * 72; set => S.SetMargin(MarginType.BottomMargin, value / 72); }
        public double HeaderMargin { get => S.GetMargin(MarginType.HeaderMargin) * 72; set => S.SetMargin(MarginType.HeaderMargin, value / 72); }
        public double FooterMargin { get => S.GetMargin(MarginType.FooterMargin) * 72; set => S.SetMargin(MarginType.FooterMargin, value / 72); }
        public string LeftHeader { get => S.Header.Left; set => S.Header.Left = value ?? ""; }
        public string CenterHeader { get => S.Header.Center; set => S.Header.Center = value ?? ""; }
        public string RightHeader { get => S.Header.Right; set => S.Header.Right = value ?? ""; }
        public string LeftFooter { get => S.Footer.Left; set => S.Footer.Left = value ?? ""; }
        public string CenterFooter { get => S.Footer.Center; set => S.Footer.Center = value ?? ""; }
        public string RightFooter { get => S.Footer.Right; set => S.Footer.Right = value ?? ""; }
    }
}
