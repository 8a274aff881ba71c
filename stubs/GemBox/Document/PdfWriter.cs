// Stand-in for GemBox.Document (outside code not served on NuGet): saving a document as PDF —
// its text laid out in lines on A4 / letter-size pages with the standard Helvetica fonts
// (paragraph text, headings in bold, table rows as tab-separated lines).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using GemBox.Document.Tables;

namespace GemBox.Document
{
    /// <summary>One line of text placed on a PDF page.</summary>
    internal class PdfLine { public string Text; public bool Bold; public double Size; public double Indent; }

    internal static class PdfWriter
    {

        internal static void Write(DocumentModel doc, Stream stream)
        {
            var pages = new List<(double w, double h, List<PdfLine> lines)>();
            foreach (var section in doc.Sections)
            {
                var ps = section.PageSetup;
                double w = ps.PageWidth, h = ps.PageHeight;
                if (ps.Orientation == PageOrientation.Landscape && w < h) { var t = w; w = h; h = t; }
                var lines = new List<PdfLine>();
                foreach (var b in section.Blocks) Collect(b, lines, w - ps.PageMargins.Left - ps.PageMargins.Right);
                double y = 0, usable = h - ps.PageMargins.Top - ps.PageMargins.Bottom;
                var page = new List<PdfLine>();
                foreach (var l in lines)
                {
                    if (l.Text == "\f" || y + l.Size * 1.2 > usable) { pages.Add((w, h, page)); page = new List<PdfLine>(); y = 0; if (l.Text == "\f") continue; }
                    page.Add(l); y += l.Size * 1.2;
                }
                pages.Add((w, h, page));
            }
            // All pages are laid out with the first section's margins, whereas GemBox.Document
            // applies each section's own page setup.
            WritePdf(pages, doc.Sections.Count > 0 ? doc.Sections[0].PageSetup.PageMargins : new PageMargins(), stream);
        }

        private static void Collect(Block b, List<PdfLine> lines, double width)
        {
            switch (b)
            {
                case Paragraph p:
                    var style = p.ParagraphFormat.Style;
                    bool bold = style != null && style.Name.StartsWith("heading", StringComparison.OrdinalIgnoreCase);
                    double size = 11;
                    // The first run's size and boldness apply to the whole paragraph, unlike
                    // GemBox.Document, which keeps each run's own formatting.
                    var firstRun = p.Inlines.OfType<Run>().FirstOrDefault();
                    if (firstRun != null && firstRun.CharacterFormat.Size > 0) size = firstRun.CharacterFormat.Size;
                    else if (style?.CharacterFormat.Size > 0) size = style.CharacterFormat.Size;
                    if (firstRun != null && firstRun.CharacterFormat.Bold) bold = true;
                    string text = p.Content.ToString().TrimEnd('\n');
                    foreach (var part in text.Split('\f'))
                    {
                        if (part != text.Split('\f')[0]) lines.Add(new PdfLine { Text = "\f", Size = size });
                        foreach (var raw in part.Split('\n')) Wrap(raw.Replace("\t", "    "), size, bold, p.ParagraphFormat.LeftIndentation, width, lines);
                    }
                    if (p.ParagraphFormat.SpaceAfter > 0) lines.Add(new PdfLine { Text = "", Size = p.ParagraphFormat.SpaceAfter / 1.2 });
                    break;
                case Table t:
                    // A row becomes plain 10-point text with its cells joined by bars, with no
                    // borders, widths or spans, unlike GemBox.Document, which draws tables as
                    // grids of cells.
                    foreach (var row in t.Rows) Wrap(row.Content.ToString().TrimEnd('\n').Replace("\n", " ").Replace("\t", "  |  "), 10, false, 0, width, lines);
                    break;
                case TableOfEntries toc:
                    foreach (var e in toc.Entries) Collect(e, lines, width);
                    break;
            }
        }

        private static void Wrap(string text, double size, bool bold, double indent, double width, List<PdfLine> lines)
        {
            // Line length is estimated at half the font size per character rather than measured
            // from font metrics as in GemBox.Document.
            int max = Math.Max(10, (int)((width - indent) / (size * 0.5)));
            if (text.Length == 0) { lines.Add(new PdfLine { Text = "", Size = size, Bold = bold, Indent = indent }); return; }
            while (text.Length > 0)
            {
                int cut = text.Length <= max ? text.Length : text.LastIndexOf(' ', max) > 0 ? text.LastIndexOf(' ', max) : max;
                lines.Add(new PdfLine { Text = text.Substring(0, cut), Size = size, Bold = bold, Indent = indent });
                text = text.Substring(cut).TrimStart(' ');
            }
        }

        /// <summary>
        /// Characters past 255 print as '?', unlike GemBox.Document, which embeds fonts that can
        /// show them.
        /// </summary>
        private static string Escape(string s)
        {
            var sb = new StringBuilder();
            foreach (char c in s)
            {
                if (c == '(' || c == ')' || c == '\\') sb.Append('\\').Append(c);
                else if (c < 32) sb.Append(' ');
                else if (c < 256) sb.Append(c);
                else sb.Append('?');
            }
            return sb.ToString();
        }

        internal static void WritePdf(List<(double w, double h, List<PdfLine> lines)> pages, PageMargins margins, Stream output)
        {
            var inv = CultureInfo.InvariantCulture;
            var enc = Encoding.GetEncoding(1252);
            var offsets = new List<long>();
            var body = new MemoryStream();
            void Emit(string s) { var bytes = enc.GetBytes(s); body.Write(bytes, 0, bytes.Length); }
            void Obj(string content) { offsets.Add(body.Position); Emit((offsets.Count) + " 0 obj\n" + content + "\nendobj\n"); }

            Emit("%PDF-1.4\n");
            int pageCount = pages.Count;
            // 1 catalog, 2 pages, 3 font regular, 4 font bold, then per page: page + content
            Obj("<< /Type /Catalog /Pages 2 0 R >>");
            var kids = string.Join(" ", Enumerable.Range(0, pageCount).Select(i => (5 + i * 2) + " 0 R"));
            Obj("<< /Type /Pages /Kids [" + kids + "] /Count " + pageCount + " >>");
            Obj("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");
            Obj("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica-Bold /Encoding /WinAnsiEncoding >>");
            foreach (var (w, h, lines) in pages)
            {
                var sb = new StringBuilder();
                double y = h - margins.Top;
                foreach (var l in lines)
                {
                    y -= l.Size * 1.2;
                    if (l.Text.Length == 0) continue;
                    sb.Append("BT /").Append(l.Bold ? "F2" : "F1").Append(' ').Append(l.Size.ToString("0.##", inv)).Append(" Tf ")
                      .Append((margins.Left + l.Indent).ToString("0.##", inv)).Append(' ').Append(y.ToString("0.##", inv)).Append(" Td (")
                      .Append(Escape(l.Text)).Append(") Tj ET\n");
                }
                int pageObj = offsets.Count + 1;
                Obj("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " + w.ToString("0.##", inv) + " " + h.ToString("0.##", inv) + "] /Resources << /Font << /F1 3 0 R /F2 4 0 R >> >> /Contents " + (pageObj + 1) + " 0 R >>");
                var content = sb.ToString();
                Obj("<< /Length " + enc.GetByteCount(content) + " >>\nstream\n" + content + "endstream");
            }
            long xref = body.Position;
            var x = new StringBuilder("xref\n0 " + (offsets.Count + 1) + "\n0000000000 65535 f \n");
            foreach (var o in offsets) x.Append(o.ToString("D10")).Append(" 00000 n \n");
            x.Append("trailer\n<< /Size " + (offsets.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            Emit(x.ToString());
            body.Position = 0;
            body.CopyTo(output);
        }
    }
}
