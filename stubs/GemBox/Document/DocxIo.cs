// Stand-in for GemBox.Document (outside code not served on NuGet): reading and writing the
// document model as an Open XML (.docx/.docm) package through DocumentFormat.OpenXml.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using GemBox.Document.Tables;

namespace GemBox.Document
{
    internal static class DocxIo
    {
        private static readonly XNamespace W = "http://schemas.openxmlformats.org/wordprocessingml/2006/main";
        private static readonly XNamespace R = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
        private static readonly XNamespace A = "http://schemas.openxmlformats.org/drawingml/2006/main";

        // ---------------- reading ----------------

        internal static DocumentModel Read(Stream stream)
        {
            // Only the style part and the document body are read in this stub. Headers, footers,
            // numbering definitions, comments and footnotes in the package are never opened.
            // GemBox.Document loads all of these, so a file read here and saved again loses them.
            var doc = new DocumentModel();
            using (var pkg = WordprocessingDocument.Open(stream, false))
            {
                var main = pkg.MainDocumentPart;
                var styleIds = new Dictionary<string, Style>();
                if (main.StyleDefinitionsPart != null)
                {
                    XDocument sx;
                    using (var s = main.StyleDefinitionsPart.GetStream()) sx = XDocument.Load(s);
                    foreach (var se in sx.Root.Elements(W + "style"))
                    {
                        string id = (string)se.Attribute(W + "styleId") ?? "";
                        string name = (string)se.Element(W + "name")?.Attribute(W + "val") ?? id;
                        string type = (string)se.Attribute(W + "type") ?? "paragraph";
                        Style st;
                        if (type == "character") { var cs = new CharacterStyle(name); ReadRunProps(se.Element(W + "rPr"), cs.CharacterFormat, null); st = cs; }
                        else if (type == "paragraph") { var ps = new ParagraphStyle(name); ReadParaProps(se.Element(W + "pPr"), ps.ParagraphFormat, null); ReadRunProps(se.Element(W + "rPr"), ps.CharacterFormat, null); st = ps; }
                        else continue;
                        styleIds[id] = st;
                        doc.Styles.Add(st);
                    }
                    foreach (var se in sx.Root.Elements(W + "style"))
                    {
                        string id = (string)se.Attribute(W + "styleId") ?? "";
                        string based = (string)se.Element(W + "basedOn")?.Attribute(W + "val");
                        if (based != null && styleIds.TryGetValue(id, out var st) && styleIds.TryGetValue(based, out var b)) st.BaseStyle = b;
                    }
                }
                XDocument dx;
                using (var s = main.GetStream()) dx = XDocument.Load(s);
                var ctx = new ReadContext { Doc = doc, Styles = styleIds, Main = main };
                var section = new Section(doc);
                doc.Sections.Add(section);
                var body = dx.Root.Element(W + "body");
                foreach (var e in body.Elements())
                {
                    if (e.Name == W + "sectPr") { ReadSectPr(e, section); continue; }
                    var block = ReadBlock(e, ctx);
                    if (block != null) section.Blocks.Add(block);
                    var inner = e.Element(W + "pPr")?.Element(W + "sectPr");
                    if (inner != null) { ReadSectPr(inner, section); section = new Section(doc); doc.Sections.Add(section); }
                }
                if (section.Blocks.Count == 0 && doc.Sections.Count > 1) doc.Sections.Remove(section);
            }
            return doc;
        }

        private class ReadContext
        {
            public DocumentModel Doc;
            public Dictionary<string, Style> Styles;
            public MainDocumentPart Main;
            public Dictionary<string, string> BookmarkNames = new Dictionary<string, string>();
        }

        /// <summary>
        /// Only the page size and orientation are taken from the section properties. Margins
        /// (pgMar), headers and footers are left at the Section defaults, unlike GemBox.Document,
        /// which reads them. A round trip therefore writes the default margins back through SectPr,
        /// not the file's own.
        /// </summary>
        private static void ReadSectPr(XElement e, Section section)
        {
            var pg = e.Element(W + "pgSz");
            if (pg != null)
            {
                section.PageSetup.PageWidth = Twips(pg.Attribute(W + "w"), section.PageSetup.PageWidth);
                section.PageSetup.PageHeight = Twips(pg.Attribute(W + "h"), section.PageSetup.PageHeight);
                section.PageSetup.Orientation = (string)pg.Attribute(W + "orient") == "landscape" ? PageOrientation.Landscape : PageOrientation.Portrait;
            }
        }

        private static double Twips(XAttribute a, double fallback) => a != null && double.TryParse(a.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out var v) ? v / 20.0 : fallback;

        private static Block ReadBlock(XElement e, ReadContext ctx)
        {
            if (e.Name == W + "p") return ReadParagraph(e, ctx);
            if (e.Name == W + "tbl") return ReadTable(e, ctx);
            if (e.Name == W + "sdt")
            {
                // a content control (e.g. a table of contents): its paragraphs are kept
                var content = e.Element(W + "sdtContent");
                if (content == null) return null;
                var toc = new TableOfEntries(ctx.Doc);
                foreach (var c in content.Elements()) { var b = ReadBlock(c, ctx); if (b != null) toc.Entries.Add(b); }
                return toc;
            }
            return null;
        }

        private static Paragraph ReadParagraph(XElement p, ReadContext ctx)
        {
            var para = new Paragraph(ctx.Doc);
            ReadParaProps(p.Element(W + "pPr"), para.ParagraphFormat, ctx);
            ReadInlines(p.Elements(), para.Inlines, ctx);
            return para;
        }

        private static void ReadInlines(IEnumerable<XElement> elements, InlineCollection target, ReadContext ctx)
        {
            Field openField = null;
            bool inResult = false;
            var instr = new System.Text.StringBuilder();
            foreach (var e in elements)
            {
                if (e.Name == W + "pPr") continue;
                if (e.Name == W + "bookmarkStart")
                {
                    string name = (string)e.Attribute(W + "name") ?? "";
                    ctx.BookmarkNames[(string)e.Attribute(W + "id") ?? ""] = name;
                    if (name != "_GoBack") target.Add(new BookmarkStart(ctx.Doc, name));
                }
                else if (e.Name == W + "bookmarkEnd")
                {
                    if (ctx.BookmarkNames.TryGetValue((string)e.Attribute(W + "id") ?? "", out var name) && name != "_GoBack")
                        target.Add(new BookmarkEnd(ctx.Doc, name));
                }
                else if (e.Name == W + "hyperlink")
                {
                    string address = (string)e.Attribute(W + "anchor");
                    string rid = (string)e.Attribute(R + "id");
                    if (rid != null)
                    {
                        var rel = ctx.Main.HyperlinkRelationships.FirstOrDefault(h => h.Id == rid);
                        if (rel != null) address = rel.Uri.OriginalString;
                    }
                    var link = new Hyperlink(ctx.Doc, address ?? "", (string)null) { IsBookmarkLink = e.Attribute(W + "anchor") != null };
                    ReadInlines(e.Elements(), link.DisplayInlines, ctx);
                    target.Add(link);
                }
                else if (e.Name == W + "fldSimple")
                {
                    var f = NewField(ctx.Doc, (string)e.Attribute(W + "instr") ?? "");
                    ReadInlines(e.Elements(), f.ResultInlines, ctx);
                    target.Add(f);
                }
                else if (e.Name == W + "r")
                {
                    var fldChar = e.Element(W + "fldChar");
                    if (fldChar != null)
                    {
                        string t = (string)fldChar.Attribute(W + "fldCharType");
                        if (t == "begin") { instr.Clear(); openField = null; inResult = false; }
                        else if (t == "separate") { openField = NewField(ctx.Doc, instr.ToString()); inResult = true; }
                        else if (t == "end") { target.Add(openField ?? NewField(ctx.Doc, instr.ToString())); openField = null; inResult = false; instr.Clear(); }
                        continue;
                    }
                    var instrText = e.Element(W + "instrText");
                    if (instrText != null) { instr.Append(instrText.Value); continue; }
                    ReadRun(e, inResult && openField != null ? openField.ResultInlines : target, ctx);
                }
                else if (e.Name == W + "smartTag" || e.Name == W + "ins" || e.Name == W + "customXml")
                    ReadInlines(e.Elements(), target, ctx);
            }
        }

        private static Field NewField(DocumentModel doc, string instruction)
        {
            instruction = (instruction ?? "").Trim();
            string first = instruction.Split(new[] { ' ' }, 2)[0].ToUpperInvariant();
            string rest = instruction.Length > first.Length ? instruction.Substring(first.Length).Trim() : "";
            FieldType type;
            switch (first)
            {
                case "MERGEFIELD": type = FieldType.MergeField; break;
                case "PAGEREF": type = FieldType.PageRef; break;
                case "PAGE": type = FieldType.Page; break;
                case "NUMPAGES": type = FieldType.NumPages; break;
                case "REF": type = FieldType.Ref; break;
                case "DATE": type = FieldType.Date; break;
                case "TIME": type = FieldType.Time; break;
                case "DOCVARIABLE": type = FieldType.DocVariable; break;
                case "DOCPROPERTY": type = FieldType.DocProperty; break;
                case "HYPERLINK": type = FieldType.Hyperlink; break;
                case "TOC": type = FieldType.TOC; break;
                // Any instruction keyword not in this list becomes Unsupported, and the whole
                // instruction is kept as its text. GemBox.Document recognises many more field
                // kinds (for example IF or SEQ), so such fields have a real FieldType there but
                // not here.
                default: type = FieldType.Unsupported; rest = instruction; break;
            }
            return new Field(doc, type, rest);
        }

        private static void ReadRun(XElement r, InlineCollection target, ReadContext ctx)
        {
            var format = new CharacterFormat();
            ReadRunProps(r.Element(W + "rPr"), format, ctx);
            foreach (var c in r.Elements())
            {
                if (c.Name == W + "t") target.Add(new Run(ctx.Doc, c.Value, format));
                else if (c.Name == W + "tab") target.Add(new SpecialCharacter(ctx.Doc, SpecialCharacterType.Tab));
                else if (c.Name == W + "br")
                {
                    string type = (string)c.Attribute(W + "type");
                    target.Add(new SpecialCharacter(ctx.Doc, type == "page" ? SpecialCharacterType.PageBreak : type == "column" ? SpecialCharacterType.ColumnBreak : SpecialCharacterType.LineBreak));
                }
                else if (c.Name == W + "drawing")
                {
                    var blip = c.Descendants(A + "blip").FirstOrDefault();
                    string rid = (string)blip?.Attribute(R + "embed");
                    var extent = c.Descendants().FirstOrDefault(x => x.Name.LocalName == "extent");
                    double w = extent != null ? (long)extent.Attribute("cx") / 12700.0 : 100, h = extent != null ? (long)extent.Attribute("cy") / 12700.0 : 100;
                    if (rid != null && ctx.Main.GetPartById(rid) is ImagePart ip)
                        using (var s = ip.GetStream()) { var ms = new MemoryStream(); s.CopyTo(ms); target.Add(new Picture(ctx.Doc, ms.ToArray(), w, h)); }
                }
            }
        }

        private static void ReadRunProps(XElement rPr, CharacterFormat f, ReadContext ctx)
        {
            if (rPr == null) return;
            f.Bold = On(rPr.Element(W + "b"));
            f.Italic = On(rPr.Element(W + "i"));
            f.Strikethrough = On(rPr.Element(W + "strike"));
            f.Hidden = On(rPr.Element(W + "vanish"));
            var u = (string)rPr.Element(W + "u")?.Attribute(W + "val");
            // Every underline value other than none and double is read as Single. RunProps does
            // write dotted, dash and wave, so those kinds come back as a single underline after a
            // save and reload here. GemBox.Document keeps them as their own UnderlineType.
            if (u != null) f.UnderlineStyle = u == "none" ? UnderlineType.None : u == "double" ? UnderlineType.Double : UnderlineType.Single;
            var sz = (string)rPr.Element(W + "sz")?.Attribute(W + "val");
            if (sz != null && double.TryParse(sz, NumberStyles.Any, CultureInfo.InvariantCulture, out var half)) f.Size = half / 2;
            var color = (string)rPr.Element(W + "color")?.Attribute(W + "val");
            if (color != null) f.FontColor = Color.FromHex(color);
            var font = (string)rPr.Element(W + "rFonts")?.Attribute(W + "ascii");
            if (font != null) f.FontName = font;
            var rStyle = (string)rPr.Element(W + "rStyle")?.Attribute(W + "val");
            if (rStyle != null && ctx != null && ctx.Styles.TryGetValue(rStyle, out var st)) f.Style = st as CharacterStyle;
        }

        private static bool On(XElement e)
        {
            if (e == null) return false;
            var v = (string)e.Attribute(W + "val");
            return v == null || v == "1" || v == "true" || v == "on";
        }

        /// <summary>
        /// Alignment, spacing, indentation, keep-with-next, page-break-before and the style are
        /// read here. Tab stops, borders and outline level are not read back, although ParaProps
        /// writes them, unlike GemBox.Document, which reads them. After a round trip those values
        /// are lost.
        /// </summary>
        private static void ReadParaProps(XElement pPr, ParagraphFormat f, ReadContext ctx)
        {
            if (pPr == null) return;
            var jc = (string)pPr.Element(W + "jc")?.Attribute(W + "val");
            if (jc != null) f.Alignment = jc == "center" ? HorizontalAlignment.Center : jc == "right" || jc == "end" ? HorizontalAlignment.Right : jc == "both" ? HorizontalAlignment.Justify : HorizontalAlignment.Left;
            var spacing = pPr.Element(W + "spacing");
            if (spacing != null) { f.SpaceBefore = Twips(spacing.Attribute(W + "before"), 0); f.SpaceAfter = Twips(spacing.Attribute(W + "after"), 0); }
            var ind = pPr.Element(W + "ind");
            if (ind != null) { f.LeftIndentation = Twips(ind.Attribute(W + "left") ?? ind.Attribute(W + "start"), 0); f.RightIndentation = Twips(ind.Attribute(W + "right") ?? ind.Attribute(W + "end"), 0); }
            f.KeepWithNext = On(pPr.Element(W + "keepNext"));
            f.PageBreakBefore = On(pPr.Element(W + "pageBreakBefore"));
            var pStyle = (string)pPr.Element(W + "pStyle")?.Attribute(W + "val");
            if (pStyle != null && ctx != null && ctx.Styles.TryGetValue(pStyle, out var st)) f.Style = st as ParagraphStyle;
        }

        /// <summary>
        /// Only row height, gridSpan and the cell contents are read. Table and cell borders, cell
        /// shading and hidden rows, which TableXml writes, are skipped here, unlike
        /// GemBox.Document, which loads them.
        /// </summary>
        private static Table ReadTable(XElement tbl, ReadContext ctx)
        {
            var table = new Table(ctx.Doc);
            foreach (var tr in tbl.Elements(W + "tr"))
            {
                var row = new TableRow(ctx.Doc);
                var h = tr.Element(W + "trPr")?.Element(W + "trHeight");
                if (h != null) row.RowFormat.Height = new TableRowHeight(Twips(h.Attribute(W + "val"), 0), (string)h.Attribute(W + "hRule") == "exact" ? TableRowHeightRule.Exactly : TableRowHeightRule.AtLeast);
                foreach (var tc in tr.Elements(W + "tc"))
                {
                    var cell = new TableCell(ctx.Doc);
                    var span = (string)tc.Element(W + "tcPr")?.Element(W + "gridSpan")?.Attribute(W + "val");
                    if (span != null && int.TryParse(span, out int n)) cell.ColumnSpan = n;
                    foreach (var b in tc.Elements()) { var block = ReadBlock(b, ctx); if (block != null) cell.Blocks.Add(block); }
                    row.Cells.Add(cell);
                }
                table.Rows.Add(row);
            }
            return table;
        }

        // ---------------- writing ----------------

        private class WriteContext
        {
            public MainDocumentPart Main;
            public Dictionary<Style, string> StyleIds = new Dictionary<Style, string>();
            public int BookmarkId;
            public Dictionary<string, int> BookmarkIds = new Dictionary<string, int>();
        }

        /// <summary>
        /// Only a style part and a main document part are written. No header, footer, numbering or
        /// settings part is created, so lists and headers do not reach the file, unlike a
        /// GemBox.Document save. List styles get only a name entry with type "numbering", and no
        /// numbering definitions go with them.
        /// </summary>
        internal static void Write(DocumentModel doc, Stream stream, bool macroEnabled)
        {
            var ms = new MemoryStream();
            using (var pkg = WordprocessingDocument.Create(ms, macroEnabled ? WordprocessingDocumentType.MacroEnabledDocument : WordprocessingDocumentType.Document))
            {
                var main = pkg.AddMainDocumentPart();
                var ctx = new WriteContext { Main = main };
                var stylesPart = main.AddNewPart<StyleDefinitionsPart>();
                var styles = new XElement(W + "styles", new XAttribute(XNamespace.Xmlns + "w", W));
                int n = 0;
                // styles given to paragraphs or runs without being added to the document are written too
                var allStyles = doc.Styles.ToList();
                foreach (var e in doc.GetChildElements(true))
                {
                    Style used = e is Paragraph p ? (Style)p.ParagraphFormat.Style : e is Run r ? r.CharacterFormat.Style : null;
                    for (var st = used; st != null; st = st.BaseStyle) if (!allStyles.Contains(st)) allStyles.Add(st);
                }
                foreach (var st in allStyles)
                {
                    string id = new string(st.Name.Where(char.IsLetterOrDigit).ToArray());
                    if (id.Length == 0 || ctx.StyleIds.ContainsValue(id)) id = "S" + (++n);
                    ctx.StyleIds[st] = id;
                }
                foreach (var st in allStyles)
                {
                    var se = new XElement(W + "style", new XAttribute(W + "type", st is CharacterStyle ? "character" : st is ListStyle ? "numbering" : "paragraph"),
                        new XAttribute(W + "styleId", ctx.StyleIds[st]), new XElement(W + "name", new XAttribute(W + "val", st.Name)));
                    if (st.BaseStyle != null && ctx.StyleIds.TryGetValue(st.BaseStyle, out var bid)) se.Add(new XElement(W + "basedOn", new XAttribute(W + "val", bid)));
                    if (st is ParagraphStyle ps) { se.Add(ParaProps(ps.ParagraphFormat, null)); se.Add(RunProps(ps.CharacterFormat, null)); }
                    else if (st is CharacterStyle cs) se.Add(RunProps(cs.CharacterFormat, null));
                    styles.Add(se);
                }
                using (var s = stylesPart.GetStream(FileMode.Create)) new XDocument(styles).Save(s);

                var body = new XElement(W + "body");
                for (int i = 0; i < doc.Sections.Count; i++)
                {
                    var sec = doc.Sections[i];
                    var blocks = sec.Blocks.ToList();
                    foreach (var b in blocks) body.Add(BlockXml(b, ctx));
                    var sectPr = SectPr(sec);
                    if (i < doc.Sections.Count - 1)
                    {
                        // a section ends with a paragraph holding its settings
                        body.Add(new XElement(W + "p", new XElement(W + "pPr", sectPr)));
                    }
                    else body.Add(sectPr);
                }
                var document = new XElement(W + "document", new XAttribute(XNamespace.Xmlns + "w", W), new XAttribute(XNamespace.Xmlns + "r", R), body);
                using (var s = main.GetStream(FileMode.Create)) new XDocument(document).Save(s);
            }
            ms.Position = 0;
            ms.CopyTo(stream);
        }

        private static XElement SectPr(Section sec)
        {
            var ps = sec.PageSetup;
            double w = ps.PageWidth, h = ps.PageHeight;
            if (ps.Orientation == PageOrientation.Landscape && w < h) { var t = w; w = h; h = t; }
            var pg = new XElement(W + "pgSz", new XAttribute(W + "w", (int)(w * 20)), new XAttribute(W + "h", (int)(h * 20)));
            if (ps.Orientation == PageOrientation.Landscape) pg.Add(new XAttribute(W + "orient", "landscape"));
            return new XElement(W + "sectPr", pg,
                new XElement(W + "pgMar", new XAttribute(W + "top", (int)(ps.PageMargins.Top * 20)), new XAttribute(W + "right", (int)(ps.PageMargins.Right * 20)),
                    new XAttribute(W + "bottom", (int)(ps.PageMargins.Bottom * 20)), new XAttribute(W + "left", (int)(ps.PageMargins.Left * 20))));
        }

        private static IEnumerable<XElement> BlockXml(Block b, WriteContext ctx)
        {
            switch (b)
            {
                case Paragraph p: yield return ParagraphXml(p, ctx); break;
                case Table t: yield return TableXml(t, ctx); break;
                case TableOfEntries toc:
                    foreach (var e in toc.Entries) foreach (var x in BlockXml(e, ctx)) yield return x;
                    break;
            }
        }

        private static XElement ParagraphXml(Paragraph p, WriteContext ctx)
        {
            var e = new XElement(W + "p", ParaProps(p.ParagraphFormat, ctx));
            AddInlines(e, p.Inlines, ctx);
            return e;
        }

        private static void AddInlines(XElement target, IEnumerable<Inline> inlines, WriteContext ctx)
        {
            foreach (var i in inlines)
            {
                switch (i)
                {
                    case Run r:
                        target.Add(new XElement(W + "r", RunProps(r.CharacterFormat, ctx), new XElement(W + "t", new XAttribute(XNamespace.Xml + "space", "preserve"), r.Text ?? "")));
                        break;
                    case SpecialCharacter sc:
                        target.Add(new XElement(W + "r", sc.CharacterType == SpecialCharacterType.Tab ? new XElement(W + "tab")
                            : sc.CharacterType == SpecialCharacterType.PageBreak ? new XElement(W + "br", new XAttribute(W + "type", "page"))
                            : sc.CharacterType == SpecialCharacterType.ColumnBreak ? new XElement(W + "br", new XAttribute(W + "type", "column"))
                            : new XElement(W + "br")));
                        break;
                    case BookmarkStart bs:
                        if (!ctx.BookmarkIds.ContainsKey(bs.Name)) ctx.BookmarkIds[bs.Name] = ++ctx.BookmarkId;
                        target.Add(new XElement(W + "bookmarkStart", new XAttribute(W + "id", ctx.BookmarkIds[bs.Name]), new XAttribute(W + "name", bs.Name)));
                        break;
                    case BookmarkEnd be:
                        if (!ctx.BookmarkIds.ContainsKey(be.Name)) ctx.BookmarkIds[be.Name] = ++ctx.BookmarkId;
                        target.Add(new XElement(W + "bookmarkEnd", new XAttribute(W + "id", ctx.BookmarkIds[be.Name])));
                        break;
                    case Hyperlink h:
                        XElement link;
                        if (h.IsBookmarkLink) link = new XElement(W + "hyperlink", new XAttribute(W + "anchor", h.Address ?? ""));
                        else
                        {
                            string rid;
                            try { rid = ctx.Main.AddHyperlinkRelationship(new Uri(h.Address ?? "", UriKind.RelativeOrAbsolute), true).Id; }
                            catch (Exception) { rid = null; }
                            link = rid != null ? new XElement(W + "hyperlink", new XAttribute(R + "id", rid)) : new XElement(W + "hyperlink");
                        }
                        AddInlines(link, h.DisplayInlines, ctx);
                        target.Add(link);
                        break;
                    case Field f:
                        string code = FieldCode(f);
                        target.Add(new XElement(W + "r", new XElement(W + "fldChar", new XAttribute(W + "fldCharType", "begin"))));
                        target.Add(new XElement(W + "r", new XElement(W + "instrText", new XAttribute(XNamespace.Xml + "space", "preserve"), " " + code + " ")));
                        target.Add(new XElement(W + "r", new XElement(W + "fldChar", new XAttribute(W + "fldCharType", "separate"))));
                        AddInlines(target, f.ResultInlines, ctx);
                        target.Add(new XElement(W + "r", new XElement(W + "fldChar", new XAttribute(W + "fldCharType", "end"))));
                        break;
                    case Picture pic:
                        target.Add(PictureXml(pic, ctx));
                        break;
                }
            }
        }

        private static string FieldCode(Field f)
        {
            switch (f.FieldType)
            {
                case FieldType.MergeField: return "MERGEFIELD " + f.InstructionText;
                case FieldType.PageRef: return "PAGEREF " + f.InstructionText;
                case FieldType.Page: return "PAGE " + f.InstructionText;
                case FieldType.NumPages: return "NUMPAGES " + f.InstructionText;
                case FieldType.Ref: return "REF " + f.InstructionText;
                case FieldType.Date: return "DATE " + f.InstructionText;
                case FieldType.Time: return "TIME " + f.InstructionText;
                case FieldType.DocVariable: return "DOCVARIABLE " + f.InstructionText;
                case FieldType.DocProperty: return "DOCPROPERTY " + f.InstructionText;
                case FieldType.Hyperlink: return "HYPERLINK " + f.InstructionText;
                case FieldType.TOC: return "TOC " + f.InstructionText;
                default: return f.InstructionText;
            }
        }

        private static int _pictureId;

        private static XElement PictureXml(Picture pic, WriteContext ctx)
        {
            var part = ctx.Main.AddImagePart(ImagePartType.Png);
            byte[] data = pic.ImageData;
            try
            {
                using (var src = new MemoryStream(data)) using (var img = System.Drawing.Image.FromStream(src)) using (var png = new MemoryStream())
                { img.Save(png, System.Drawing.Imaging.ImageFormat.Png); data = png.ToArray(); }
            }
            catch (Exception) { }
            using (var s = part.GetStream(FileMode.Create)) s.Write(data, 0, data.Length);
            string rid = ctx.Main.GetIdOfPart(part);
            long cx = (long)(pic.Width * 12700), cy = (long)(pic.Height * 12700);
            int id = System.Threading.Interlocked.Increment(ref _pictureId);
            XNamespace wp = "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing";
            XNamespace pic_ = "http://schemas.openxmlformats.org/drawingml/2006/picture";
            return new XElement(W + "r", new XElement(W + "drawing",
                new XElement(wp + "inline",
                    new XElement(wp + "extent", new XAttribute("cx", cx), new XAttribute("cy", cy)),
                    new XElement(wp + "docPr", new XAttribute("id", id), new XAttribute("name", "Picture " + id)),
                    new XElement(A + "graphic", new XElement(A + "graphicData", new XAttribute("uri", "http://schemas.openxmlformats.org/drawingml/2006/picture"),
                        new XElement(pic_ + "pic",
                            new XElement(pic_ + "nvPicPr", new XElement(pic_ + "cNvPr", new XAttribute("id", id), new XAttribute("name", "Picture " + id)), new XElement(pic_ + "cNvPicPr")),
                            new XElement(pic_ + "blipFill", new XElement(A + "blip", new XAttribute(R + "embed", rid)), new XElement(A + "stretch", new XElement(A + "fillRect"))),
                            new XElement(pic_ + "spPr", new XElement(A + "xfrm", new XElement(A + "off", new XAttribute("x", 0), new XAttribute("y", 0)), new XElement(A + "ext", new XAttribute("cx", cx), new XAttribute("cy", cy))),
                                new XElement(A + "prstGeom", new XAttribute("prst", "rect")))))))));
        }

        private static XElement RunProps(CharacterFormat f, WriteContext ctx)
        {
            var e = new XElement(W + "rPr");
            if (f.Style != null && ctx != null && ctx.StyleIds.TryGetValue(f.Style, out var sid)) e.Add(new XElement(W + "rStyle", new XAttribute(W + "val", sid)));
            if (!string.IsNullOrEmpty(f.FontName)) e.Add(new XElement(W + "rFonts", new XAttribute(W + "ascii", f.FontName), new XAttribute(W + "hAnsi", f.FontName), new XAttribute(W + "cs", f.FontName)));
            if (f.Bold) e.Add(new XElement(W + "b"));
            if (f.Italic) e.Add(new XElement(W + "i"));
            if (f.Strikethrough) e.Add(new XElement(W + "strike"));
            if (f.Hidden) e.Add(new XElement(W + "vanish"));
            if (!f.FontColor.IsEmpty) e.Add(new XElement(W + "color", new XAttribute(W + "val", f.FontColor.Hex)));
            if (f.Size > 0) e.Add(new XElement(W + "sz", new XAttribute(W + "val", (int)Math.Round(f.Size * 2))));
            if (f.UnderlineStyle != UnderlineType.None) e.Add(new XElement(W + "u", new XAttribute(W + "val", f.UnderlineStyle == UnderlineType.Double ? "double" : f.UnderlineStyle == UnderlineType.Dotted ? "dotted" : f.UnderlineStyle == UnderlineType.Dashed ? "dash" : f.UnderlineStyle == UnderlineType.Wave ? "wave" : "single")));
            return e;
        }

        private static XElement ParaProps(ParagraphFormat f, WriteContext ctx)
        {
            var e = new XElement(W + "pPr");
            if (f.Style != null && ctx != null && ctx.StyleIds.TryGetValue(f.Style, out var sid)) e.Add(new XElement(W + "pStyle", new XAttribute(W + "val", sid)));
            if (f.KeepWithNext) e.Add(new XElement(W + "keepNext"));
            if (f.PageBreakBefore) e.Add(new XElement(W + "pageBreakBefore"));
            var borders = BordersXml(W + "pBdr", f.Borders, false);
            if (borders != null) e.Add(borders);
            if (f.Tabs.Count > 0)
                e.Add(new XElement(W + "tabs", f.Tabs.Select(t => new XElement(W + "tab",
                    new XAttribute(W + "val", t.Alignment == TabStopAlignment.Right ? "right" : t.Alignment == TabStopAlignment.Center ? "center" : t.Alignment == TabStopAlignment.Decimal ? "decimal" : "left"),
                    new XAttribute(W + "leader", t.Leader == TabStopLeader.Dot ? "dot" : t.Leader == TabStopLeader.Hyphen ? "hyphen" : t.Leader == TabStopLeader.Underscore ? "underscore" : "none"),
                    new XAttribute(W + "pos", (int)(t.Position * 20))))));
            e.Add(new XElement(W + "spacing", new XAttribute(W + "before", (int)(f.SpaceBefore * 20)), new XAttribute(W + "after", (int)(f.SpaceAfter * 20))));
            if (f.LeftIndentation != 0 || f.RightIndentation != 0)
                e.Add(new XElement(W + "ind", new XAttribute(W + "left", (int)(f.LeftIndentation * 20)), new XAttribute(W + "right", (int)(f.RightIndentation * 20))));
            string jc = f.Alignment == HorizontalAlignment.Center ? "center" : f.Alignment == HorizontalAlignment.Right ? "right" : f.Alignment == HorizontalAlignment.Justify ? "both" : null;
            if (jc != null) e.Add(new XElement(W + "jc", new XAttribute(W + "val", jc)));
            if (f.OutlineLevel > 0) e.Add(new XElement(W + "outlineLvl", new XAttribute(W + "val", f.OutlineLevel - 1)));
            return e;
        }

        private static XElement BordersXml(XName name, Borders borders, bool table)
        {
            var defined = borders.Defined.ToList();
            if (defined.Count == 0) return null;
            var e = new XElement(name);
            foreach (var kv in defined)
            {
                string side = kv.Key == MultipleBorderTypes.Top ? "top" : kv.Key == MultipleBorderTypes.Bottom ? "bottom" : kv.Key == MultipleBorderTypes.Left ? "left"
                    : kv.Key == MultipleBorderTypes.Right ? "right" : kv.Key == MultipleBorderTypes.InsideHorizontal ? "insideH" : "insideV";
                if (!table && (side == "insideH" || side == "insideV")) continue;
                string val = kv.Value.Style == BorderStyle.Double ? "double" : kv.Value.Style == BorderStyle.Dotted ? "dotted" : kv.Value.Style == BorderStyle.Dashed ? "dashed" : kv.Value.Style == BorderStyle.Thick ? "thick" : "single";
                e.Add(new XElement(W + side, new XAttribute(W + "val", val), new XAttribute(W + "sz", (int)Math.Max(2, kv.Value.Width * 8)), new XAttribute(W + "color", kv.Value.Color.Hex)));
            }
            return e;
        }

        private static XElement TableXml(Table t, WriteContext ctx)
        {
            var tblPr = new XElement(W + "tblPr", new XElement(W + "tblW", new XAttribute(W + "w", 0), new XAttribute(W + "type", "auto")));
            var b = BordersXml(W + "tblBorders", t.TableFormat.Borders, true);
            if (b != null) tblPr.Add(b);
            int columns = t.Rows.Count == 0 ? 0 : t.Rows.Max(r => r.Cells.Sum(c => Math.Max(1, c.ColumnSpan)));
            var grid = new XElement(W + "tblGrid");
            for (int i = 0; i < columns; i++) grid.Add(new XElement(W + "gridCol"));
            var e = new XElement(W + "tbl", tblPr, grid);
            foreach (var row in t.Rows)
            {
                var tr = new XElement(W + "tr");
                var trPr = new XElement(W + "trPr");
                if (row.RowFormat.Hidden) trPr.Add(new XElement(W + "hidden"));
                if (row.RowFormat.Height != null)
                    trPr.Add(new XElement(W + "trHeight", new XAttribute(W + "val", (int)(row.RowFormat.Height.Value * 20)),
                        new XAttribute(W + "hRule", row.RowFormat.Height.HeightRule == TableRowHeightRule.Exactly ? "exact" : "atLeast")));
                if (trPr.HasElements) tr.Add(trPr);
                foreach (var cell in row.Cells)
                {
                    var tcPr = new XElement(W + "tcPr");
                    if (cell.ColumnSpan > 1) tcPr.Add(new XElement(W + "gridSpan", new XAttribute(W + "val", cell.ColumnSpan)));
                    var cb = BordersXml(W + "tcBorders", cell.CellFormat.Borders, false);
                    if (cb != null) tcPr.Add(cb);
                    if (!cell.CellFormat.BackgroundColor.IsEmpty) tcPr.Add(new XElement(W + "shd", new XAttribute(W + "val", "clear"), new XAttribute(W + "color", "auto"), new XAttribute(W + "fill", cell.CellFormat.BackgroundColor.Hex)));
                    var tc = new XElement(W + "tc", tcPr);
                    foreach (var block in cell.Blocks) tc.Add(BlockXml(block, ctx));
                    if (!cell.Blocks.OfType<Paragraph>().Any() || cell.Blocks.LastOrDefault() is Table) tc.Add(new XElement(W + "p"));
                    tr.Add(tc);
                }
                e.Add(tr);
            }
            return e;
        }
    }
}
