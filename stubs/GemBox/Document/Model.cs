// Stand-in for GemBox.Document (outside code not served on NuGet): the document model —
// licence call, document, sections, blocks and inlines, bookmarks. Files are read and written
// by DocxIo (DocumentFormat.OpenXml). Only the members the project calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace GemBox.Document
{
    /// <summary>Licensing entry point: the stand-in accepts the key given and does nothing else with it.</summary>
    public static class ComponentInfo
    {
        /// <summary>
        /// The key is ignored and nothing is checked or limited here, while GemBox uses the key to
        /// choose between a licensed mode and a limited free mode.
        /// </summary>
        public static void SetLicense(string serialKey) { }
    }

    public enum ElementType
    {
        DocumentModel, Section, Paragraph, Table, TableRow, TableCell, Run, SpecialCharacter, Field, Hyperlink,
        BookmarkStart, BookmarkEnd, Picture, TableOfEntries
    }

    /// <summary>Any node of the document tree.</summary>
    public abstract class Element
    {
        protected Element(DocumentModel document) { Document = document; }

        public DocumentModel Document { get; internal set; }
        public Element Parent { get; internal set; }
        public abstract ElementType ElementType { get; }

        /// <summary>The direct children (in document order).</summary>
        internal virtual IEnumerable<Element> Children => Enumerable.Empty<Element>();

        /// <summary>Children of the given kinds (all kinds when none is given), recursively if asked.</summary>
        public IEnumerable<Element> GetChildElements(bool recursive, params ElementType[] filterElements)
        {
            foreach (var child in Children)
            {
                if (filterElements == null || filterElements.Length == 0 || Array.IndexOf(filterElements, child.ElementType) >= 0) yield return child;
                if (recursive)
                    foreach (var d in child.GetChildElements(true, filterElements)) yield return d;
            }
        }

        /// <summary>The text content of the element.</summary>
        internal virtual string TextContent => string.Concat(Children.Select(c => c.TextContent));

        /// <summary>A copy of this element (with its children when asked), in the same document.</summary>
        public Element Clone(bool cloneChildren) => CloneCore(cloneChildren);
        protected abstract Element CloneCore(bool cloneChildren);
        internal Element CloneTo(DocumentModel target)
        {
            var copy = Clone(true);
            copy.SetDocument(target);
            StyleMapper.Remap(copy, target);
            return copy;
        }

        internal void SetDocument(DocumentModel doc)
        {
            Document = doc;
            foreach (var c in Children) c.SetDocument(doc);
        }

        public ContentRange Content => new ContentRange(this);
    }

    /// <summary>The content of an element, as text.</summary>
    public class ContentRange
    {
        private readonly Element _element;
        internal ContentRange(Element element) { _element = element; }
        public override string ToString() => _element.TextContent;
    }

    /// <summary>A list of child elements that keeps their Parent.</summary>
    public class ElementCollection<T> : IList<T>, IList where T : Element
    {
        private readonly List<T> _items = new List<T>();
        internal readonly Element Owner;
        internal ElementCollection(Element owner) { Owner = owner; }

        public int Count => _items.Count;
        public T this[int index] { get => _items[index]; set { Adopt(value); _items[index] = value; } }
        public bool IsReadOnly => false;

        private void Adopt(T item)
        {
            if (item == null) return;
            if (item.Parent != null && item.Parent != Owner) Detach(item);
            item.Parent = Owner;
            if (Owner.Document != null && item.Document != Owner.Document) item.SetDocument(Owner.Document);
        }

        private static void Detach(Element item)
        {
            foreach (var list in ElementCollectionRegistry.ListsOf(item.Parent))
                if (list.Remove(item)) break;
        }

        public void Add(T item) { Adopt(item); _items.Add(item); }
        public void AddRange(IEnumerable<T> items) { foreach (var i in items.ToList()) Add(i); }
        public void Insert(int index, T item) { Adopt(item); _items.Insert(index, item); }
        public bool Remove(T item) { bool r = _items.Remove(item); if (r) item.Parent = null; return r; }
        public void RemoveAt(int index) { var i = _items[index]; _items.RemoveAt(index); i.Parent = null; }
        public void RemoveRange(int index, int count) { for (int i = 0; i < count; i++) RemoveAt(index); }
        public void Clear() { foreach (var i in _items) i.Parent = null; _items.Clear(); }
        public bool Contains(T item) => _items.Contains(item);
        public int IndexOf(T item) => _items.IndexOf(item);
        public void CopyTo(T[] array, int arrayIndex) => _items.CopyTo(array, arrayIndex);
        public IEnumerator<T> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();

        object IList.this[int index] { get => _items[index]; set => this[index] = (T)value; }
        bool IList.IsFixedSize => false;
        int IList.Add(object value) { Add((T)value); return _items.Count - 1; }
        bool IList.Contains(object value) => value is T t && Contains(t);
        int IList.IndexOf(object value) => value is T t ? IndexOf(t) : -1;
        void IList.Insert(int index, object value) => Insert(index, (T)value);
        void IList.Remove(object value) { if (value is T t) Remove(t); }
        void ICollection.CopyTo(Array array, int index) => ((ICollection)_items).CopyTo(array, index);
        bool ICollection.IsSynchronized => false;
        object ICollection.SyncRoot => this;

        internal bool RemoveElement(Element e) => e is T t && Remove(t);
    }

    /// <summary>Finds the child lists of an element, so an element moved elsewhere leaves its old list.</summary>
    internal static class ElementCollectionRegistry
    {
        internal interface IRemover { bool Remove(Element e); }
        internal interface IInsertable { bool Replace(Element old, Element replacement); }
        internal static IEnumerable<IRemover> ListsOf(Element parent)
        {
            switch (parent)
            {
                case DocumentModel d: yield return new R<Section>(d.Sections); break;
                case Section s: yield return new R<Block>(s.Blocks); break;
                case Paragraph p: yield return new R<Inline>(p.Inlines); break;
                case Hyperlink h: yield return new R<Inline>(h.DisplayInlines); break;
                case Tables.Table t: yield return new R<Tables.TableRow>(t.Rows); break;
                case Tables.TableRow r: yield return new R<Tables.TableCell>(r.Cells); break;
                case Tables.TableCell c: yield return new R<Block>(c.Blocks); break;
            }
        }
        private class R<T> : IRemover, IInsertable where T : Element
        {
            private readonly ElementCollection<T> _c;
            public R(ElementCollection<T> c) { _c = c; }
            public bool Remove(Element e) => _c.RemoveElement(e);
            public bool Replace(Element old, Element replacement)
            {
                if (!(old is T o) || !(replacement is T r)) return false;
                int i = _c.IndexOf(o);
                if (i < 0) return false;
                _c.RemoveAt(i);
                _c.Insert(i, r);
                return true;
            }
        }
    }

    public class SectionCollection : ElementCollection<Section> { internal SectionCollection(Element owner) : base(owner) { } }
    public class BlockCollection : ElementCollection<Block> { internal BlockCollection(Element owner) : base(owner) { } }
    public class InlineCollection : ElementCollection<Inline> { internal InlineCollection(Element owner) : base(owner) { } }

    /// <summary>A paragraph or a table.</summary>
    public abstract class Block : Element { protected Block(DocumentModel document) : base(document) { } }

    /// <summary>A piece of a paragraph: run, special character, field, bookmark mark, picture...</summary>
    public abstract class Inline : Element { protected Inline(DocumentModel document) : base(document) { } }

    /// <summary>The document: its sections, styles and bookmarks.</summary>
    public class DocumentModel : Element
    {
        public DocumentModel() : base(null)
        {
            Document = this;
            Sections = new SectionCollection(this);
            Styles = new StyleCollection(this);
        }

        public override ElementType ElementType => ElementType.DocumentModel;
        public SectionCollection Sections { get; }
        public StyleCollection Styles { get; }
        public DocumentProperties DocumentProperties { get; } = new DocumentProperties();
        public CharacterFormat DefaultCharacterFormat { get; } = new CharacterFormat();
        public ParagraphFormat DefaultParagraphFormat { get; } = new ParagraphFormat();
        public MailMerge MailMerge => new MailMerge(this);
        internal override IEnumerable<Element> Children => Sections;

        /// <summary>The bookmarks of the document, found from their start marks.</summary>
        public BookmarkCollection Bookmarks => new BookmarkCollection(this);

        /// <summary>
        /// The path overloads always use DOCX options here, whatever the file extension, while
        /// GemBox picks the format from the extension.
        /// </summary>
        public static DocumentModel Load(string path) => Load(path, LoadOptions.DocxDefault);
        public static DocumentModel Load(string path, LoadOptions options)
        {
            using (var fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                return Load(fs, options);
        }
        /// <summary>
        /// The options are ignored and the stream is always read as DOCX, while GemBox reads the
        /// format that the options name.
        /// </summary>
        public static DocumentModel Load(Stream stream, LoadOptions options)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            ms.Position = 0;
            return DocxIo.Read(ms);
        }

        /// <summary>Saves as .docx / .docm (Open XML), .txt (plain text), or .pdf (text pages); the format follows the extension.</summary>
        public void Save(string path)
        {
            // Only .pdf, .txt, .xps and .docm are told apart here, and any other extension, such
            // as .doc, .rtf or .html, is written as DOCX, while GemBox writes the format that the
            // extension names.
            string ext = Path.GetExtension(path).ToLowerInvariant();
            using (var fs = new FileStream(path, FileMode.Create, FileAccess.Write))
                Save(fs, ext == ".pdf" ? SaveOptions.PdfDefault : ext == ".txt" ? SaveOptions.TxtDefault : ext == ".xps" ? SaveOptions.XpsDefault : ext == ".docm" ? SaveOptions.DocmDefault : SaveOptions.DocxDefault);
        }
        public void Save(string path, SaveOptions options)
        {
            using (var fs = new FileStream(path, FileMode.Create, FileAccess.Write)) Save(fs, options);
        }
        public void Save(Stream stream, SaveOptions options)
        {
            switch (options.Format)
            {
                case SaveFormat.Txt:
                    var bytes = System.Text.Encoding.UTF8.GetBytes(Content.ToString());
                    stream.Write(bytes, 0, bytes.Length);
                    break;
                case SaveFormat.Pdf:
                    PdfWriter.Write(this, stream);
                    break;
                case SaveFormat.Xps:
                    // XPS output throws in this stub, while GemBox offers XPS as a save format.
                    throw new NotSupportedException("Saving as XPS is not available in this build.");
                default:
                    DocxIo.Write(this, stream, options.Format == SaveFormat.Docm);
                    break;
            }
        }

        public DocumentModel Clone() => (DocumentModel)CloneCore(true);
        public new DocumentModel Clone(bool cloneChildren) => (DocumentModel)CloneCore(cloneChildren);
        protected override Element CloneCore(bool cloneChildren)
        {
            // Only the styles, the sections and the default language are carried over. The
            // document properties and the rest of the default character and paragraph formats
            // start fresh, while GemBox clones the whole document.
            var d = new DocumentModel();
            Styles.CopyTo(d.Styles);
            if (cloneChildren) foreach (var s in Sections) d.Sections.Add((Section)s.CloneTo(d));
            d.DefaultCharacterFormat.Language = DefaultCharacterFormat.Language;
            return d;
        }

        /// <summary>Imports an element of another document into this one.</summary>
        public T Import<T>(T source, bool deepClone, bool useDestinationStyles = false) where T : Element
        {
            // Both deepClone and useDestinationStyles are ignored. The element is always copied
            // with all its children, and each style is matched by name and type to a destination
            // style or added as a copy. GemBox honours both arguments.
            return (T)source.CloneTo(this);
        }

        internal override string TextContent => string.Join("", Sections.Select(s => s.TextContent));
    }

    /// <summary>Fills the document's merge fields with data.</summary>
    public class MailMerge
    {
        private readonly DocumentModel _doc;
        internal MailMerge(DocumentModel doc) { _doc = doc; }

        /// <summary>Field name of a MERGEFIELD instruction: its first word, without quotes.</summary>
        internal static string FieldName(Field f)
        {
            var text = (f.InstructionText ?? "").Trim();
            if (text.StartsWith("\"")) { int end = text.IndexOf('"', 1); return end > 0 ? text.Substring(1, end - 1) : text.Trim('"'); }
            return text.Split(new[] { ' ' }, 2)[0];
        }

        /// <summary>Replaces each merge field named like a column of the row (case ignored) by the row's value as text.</summary>
        public void Execute(System.Data.DataRow row)
        {
            var culture = _doc.DefaultCharacterFormat.Language ?? System.Globalization.CultureInfo.CurrentCulture;
            var values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            foreach (System.Data.DataColumn c in row.Table.Columns) values[c.ColumnName] = row[c];
            Execute(values, culture);
        }

        /// <summary>Replaces each merge field named like a property of the object (or key of a dictionary).</summary>
        public void Execute(object source)
        {
            if (source is System.Data.DataRow row) { Execute(row); return; }
            var values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            if (source is IDictionary dict) foreach (DictionaryEntry e in dict) values[Convert.ToString(e.Key)] = e.Value;
            else if (source != null) foreach (var p in source.GetType().GetProperties()) values[p.Name] = p.GetValue(source, null);
            Execute(values, _doc.DefaultCharacterFormat.Language ?? System.Globalization.CultureInfo.CurrentCulture);
        }

        private void Execute(Dictionary<string, object> values, System.Globalization.CultureInfo culture)
        {
            foreach (Field f in _doc.GetChildElements(true, ElementType.Field).ToList())
            {
                if (f.FieldType != FieldType.MergeField || !values.TryGetValue(FieldName(f), out var value)) continue;
                string text = value == null || value is DBNull ? "" : Convert.ToString(value, culture);
                var format = f.ResultInlines.OfType<Run>().FirstOrDefault()?.CharacterFormat;
                var run = new Run(_doc, text, format);
                foreach (var list in ElementCollectionRegistry.ListsOf(f.Parent))
                    if (list is ElementCollectionRegistry.IInsertable ins && ins.Replace(f, run)) break;
            }
        }
    }

    /// <summary>Points the styles used by copied elements to the styles of their new document (same name), adding missing ones.</summary>
    internal static class StyleMapper
    {
        internal static void Remap(Element root, DocumentModel target)
        {
            foreach (var e in new[] { root }.Concat(root.GetChildElements(true)))
            {
                if (e is Paragraph p)
                {
                    p.ParagraphFormat.Style = (ParagraphStyle)Map(p.ParagraphFormat.Style, target);
                    p.ListFormat.Style = (ListStyle)Map(p.ListFormat.Style, target);
                }
                else if (e is Run r) r.CharacterFormat.Style = (CharacterStyle)Map(r.CharacterFormat.Style, target);
            }
        }

        internal static Style Map(Style style, DocumentModel target)
        {
            if (style == null || style.Owner == target) return style;
            var found = target.Styles.FirstOrDefault(s => string.Equals(s.Name, style.Name, StringComparison.OrdinalIgnoreCase) && s.GetType() == style.GetType());
            if (found != null) return found;
            var copy = style.CloneStyle();
            target.Styles.Add(copy);
            return copy;
        }
    }

    /// <summary>Built-in document properties.</summary>
    public class DocumentProperties
    {
        public Dictionary<string, string> BuiltIn { get; } = new Dictionary<string, string>();
        public Dictionary<string, object> Custom { get; } = new Dictionary<string, object>();
    }

    public enum PageOrientation { Portrait, Landscape }

    /// <summary>Page settings of a section.</summary>
    public class PageSetup
    {
        public PageOrientation Orientation { get; set; } = PageOrientation.Portrait;
        public double PageWidth { get; set; } = 595.3;
        public double PageHeight { get; set; } = 841.9;
        public PageMargins PageMargins { get; } = new PageMargins();
    }

    public class PageMargins
    {
        public double Top { get; set; } = 72;
        public double Bottom { get; set; } = 72;
        public double Left { get; set; } = 72;
        public double Right { get; set; } = 72;
    }

    /// <summary>A section: page settings and blocks.</summary>
    public class Section : Element
    {
        public Section(DocumentModel document) : base(document) { Blocks = new BlockCollection(this); }
        public Section(DocumentModel document, params Block[] blocks) : this(document) { Blocks.AddRange(blocks); }

        public override ElementType ElementType => ElementType.Section;
        public BlockCollection Blocks { get; }
        public new Section Clone(bool cloneChildren) => (Section)CloneCore(cloneChildren);
        public PageSetup PageSetup { get; } = new PageSetup();
        internal override IEnumerable<Element> Children => Blocks;
        internal override string TextContent => string.Concat(Blocks.Select(b => b.TextContent));

        protected override Element CloneCore(bool cloneChildren)
        {
            // Only the orientation and the page size are copied, so the clone's margins fall back
            // to the default 72 points on each side, while GemBox copies the whole page setup.
            var s = new Section(Document);
            s.PageSetup.Orientation = PageSetup.Orientation;
            s.PageSetup.PageWidth = PageSetup.PageWidth; s.PageSetup.PageHeight = PageSetup.PageHeight;
            if (cloneChildren) foreach (var b in Blocks) s.Blocks.Add((Block)b.Clone(true));
            return s;
        }
    }

    /// <summary>A paragraph: format and inlines.</summary>
    public class Paragraph : Block
    {
        public Paragraph(DocumentModel document) : base(document) { Inlines = new InlineCollection(this); }
        public Paragraph(DocumentModel document, string text) : this(document) { if (!string.IsNullOrEmpty(text)) Inlines.Add(new Run(document, text)); }
        public Paragraph(DocumentModel document, params Inline[] inlines) : this(document) { Inlines.AddRange(inlines); }

        public override ElementType ElementType => ElementType.Paragraph;
        public InlineCollection Inlines { get; }
        public new Paragraph Clone(bool cloneChildren) => (Paragraph)CloneCore(cloneChildren);
        public ParagraphFormat ParagraphFormat { get; set; } = new ParagraphFormat();
        public CharacterFormat CharacterFormatForParagraphMark { get; set; } = new CharacterFormat();
        public ListFormat ListFormat { get; set; } = new ListFormat();
        internal override IEnumerable<Element> Children => Inlines;
        internal override string TextContent => string.Concat(Inlines.Select(i => i.TextContent)) + "\n";

        protected override Element CloneCore(bool cloneChildren)
        {
            var p = new Paragraph(Document) { ParagraphFormat = ParagraphFormat.Clone(), CharacterFormatForParagraphMark = CharacterFormatForParagraphMark.Clone(), ListFormat = ListFormat.Clone() };
            if (cloneChildren) foreach (var i in Inlines) p.Inlines.Add((Inline)i.Clone(true));
            return p;
        }
    }

    /// <summary>A run of text with its character format.</summary>
    public class Run : Inline
    {
        public Run(DocumentModel document) : base(document) { }
        public Run(DocumentModel document, string text) : base(document) { Text = text; }
        public Run(DocumentModel document, string text, CharacterFormat format) : base(document) { Text = text; CharacterFormat = format?.Clone() ?? new CharacterFormat(); }

        public override ElementType ElementType => ElementType.Run;
        public string Text { get; set; } = "";
        public CharacterFormat CharacterFormat { get; set; } = new CharacterFormat();
        internal override string TextContent => Text ?? "";
        protected override Element CloneCore(bool cloneChildren) => new Run(Document, Text, CharacterFormat);
    }

    public enum SpecialCharacterType { LineBreak, PageBreak, ColumnBreak, Tab }

    /// <summary>A line break, page break, column break or tab.</summary>
    public class SpecialCharacter : Inline
    {
        public SpecialCharacter(DocumentModel document, SpecialCharacterType characterType) : base(document) { CharacterType = characterType; }
        public override ElementType ElementType => ElementType.SpecialCharacter;
        public SpecialCharacterType CharacterType { get; }
        public CharacterFormat CharacterFormat { get; set; } = new CharacterFormat();
        internal override string TextContent => CharacterType == SpecialCharacterType.Tab ? "\t" : CharacterType == SpecialCharacterType.PageBreak ? "\f" : "\n";
        /// <summary>
        /// The clone gets a fresh default CharacterFormat instead of a copy of this one's.
        /// </summary>
        protected override Element CloneCore(bool cloneChildren) => new SpecialCharacter(Document, CharacterType);
    }

    /// <summary>A hyperlink: its address and the inlines shown.</summary>
    public class Hyperlink : Inline
    {
        public Hyperlink(DocumentModel document, string address, string displayText) : base(document)
        {
            Address = address;
            DisplayInlines = new InlineCollection(this);
            if (!string.IsNullOrEmpty(displayText)) DisplayInlines.Add(new Run(document, displayText));
        }
        /// <summary>A link shown as the given inlines.</summary>
        public Hyperlink(DocumentModel document, string address, params Inline[] displayInlines) : this(document, address, (string)null)
        {
            if (displayInlines != null) foreach (var i in displayInlines) DisplayInlines.Add(i);
        }
        public override ElementType ElementType => ElementType.Hyperlink;
        public string Address { get; set; }
        public bool IsBookmarkLink { get; set; }
        public string ToolTip { get; set; }
        public InlineCollection DisplayInlines { get; }
        internal override IEnumerable<Element> Children => DisplayInlines;
        protected override Element CloneCore(bool cloneChildren)
        {
            // The display inlines are always copied, even when cloneChildren is false.
            var h = new Hyperlink(Document, Address, (string)null) { IsBookmarkLink = IsBookmarkLink, ToolTip = ToolTip };
            foreach (var i in DisplayInlines) h.DisplayInlines.Add((Inline)i.Clone(true));
            return h;
        }
    }

    public enum FieldType { None, MergeField, PageRef, Page, NumPages, Ref, Date, Time, DocVariable, DocProperty, Hyperlink, TOC, Unsupported }

    /// <summary>A field: its type, instruction text and shown result.</summary>
    public class Field : Inline
    {
        public Field(DocumentModel document, FieldType fieldType, string code = null, string result = null) : base(document)
        {
            FieldType = fieldType;
            InstructionText = code ?? "";
            ResultInlines = new InlineCollection(this);
            if (!string.IsNullOrEmpty(result)) ResultInlines.Add(new Run(document, result));
        }
        public override ElementType ElementType => ElementType.Field;
        public FieldType FieldType { get; }
        /// <summary>The field code after the field name, e.g. the merge field's name.</summary>
        public string InstructionText { get; set; }
        public string GetInstructionText() => InstructionText;
        public InlineCollection ResultInlines { get; }
        internal override IEnumerable<Element> Children => ResultInlines;
        internal override string TextContent => string.Concat(ResultInlines.Select(i => i.TextContent));
        protected override Element CloneCore(bool cloneChildren)
        {
            // The result inlines are always copied, even when cloneChildren is false.
            var f = new Field(Document, FieldType, InstructionText);
            foreach (var i in ResultInlines) f.ResultInlines.Add((Inline)i.Clone(true));
            return f;
        }
    }

    /// <summary>A picture (its image bytes and size in points).</summary>
    public class Picture : Inline
    {
        public Picture(DocumentModel document, string path) : base(document)
        {
            ImageData = File.ReadAllBytes(path);
            try { using (var img = System.Drawing.Image.FromFile(path)) { Width = img.Width * 72.0 / Math.Max(1, img.HorizontalResolution); Height = img.Height * 72.0 / Math.Max(1, img.VerticalResolution); } }
            catch (Exception) { Width = Height = 100; }
        }
        public Picture(DocumentModel document, Stream stream) : base(document)
        {
            var ms = new MemoryStream(); stream.CopyTo(ms); ImageData = ms.ToArray();
            try { ms.Position = 0; using (var img = System.Drawing.Image.FromStream(ms)) { Width = img.Width * 72.0 / Math.Max(1, img.HorizontalResolution); Height = img.Height * 72.0 / Math.Max(1, img.VerticalResolution); } }
            catch (Exception) { Width = Height = 100; }
        }
        public Picture(DocumentModel document, string path, double width, double height, LengthUnit unit = LengthUnit.Point) : this(document, path)
        {
            Width = LengthUnitConverter.ToPoints(width, unit); Height = LengthUnitConverter.ToPoints(height, unit);
        }
        internal Picture(DocumentModel document, byte[] data, double width, double height) : base(document) { ImageData = data; Width = width; Height = height; }
        public override ElementType ElementType => ElementType.Picture;
        internal byte[] ImageData { get; }
        public double Width { get => Layout.Size.Width; set => Layout.Size = new Size(value, Layout.Size.Height); }
        public double Height { get => Layout.Size.Height; set => Layout.Size = new Size(Layout.Size.Width, value); }
        /// <summary>Placement of the picture: its size in points.</summary>
        public PictureLayout Layout { get; } = new PictureLayout();
        protected override Element CloneCore(bool cloneChildren) => new Picture(Document, ImageData, Width, Height);
    }

    /// <summary>Placement of a picture in the text.</summary>
    public class PictureLayout
    {
        public Size Size { get; set; } = new Size(100, 100);
    }

    public enum LengthUnit { Point, Inch, Centimeter, Millimeter, Pixel, Twip, Emu }

    internal static class LengthUnitConverter
    {
        internal static double ToPoints(double v, LengthUnit u)
        {
            switch (u)
            {
                case LengthUnit.Inch: return v * 72;
                case LengthUnit.Centimeter: return v * 72 / 2.54;
                case LengthUnit.Millimeter: return v * 72 / 25.4;
                case LengthUnit.Pixel: return v * 0.75;
                case LengthUnit.Twip: return v / 20;
                case LengthUnit.Emu: return v / 12700;
                default: return v;
            }
        }
    }

    /// <summary>The start mark of a bookmark.</summary>
    public class BookmarkStart : Inline
    {
        public BookmarkStart(DocumentModel document, string name) : base(document) { Name = name; }
        public override ElementType ElementType => ElementType.BookmarkStart;
        public string Name { get; set; }
        public Bookmark Bookmark => Document?.Bookmarks[Name];
        protected override Element CloneCore(bool cloneChildren) => new BookmarkStart(Document, Name);
    }

    /// <summary>The end mark of a bookmark.</summary>
    public class BookmarkEnd : Inline
    {
        public BookmarkEnd(DocumentModel document, string name) : base(document) { Name = name; }
        public override ElementType ElementType => ElementType.BookmarkEnd;
        public string Name { get; set; }
        protected override Element CloneCore(bool cloneChildren) => new BookmarkEnd(Document, Name);
    }

    /// <summary>A bookmark: its name and its two marks.</summary>
    public class Bookmark
    {
        internal Bookmark(BookmarkStart start, BookmarkEnd end) { Start = start; End = end; }
        public string Name => Start.Name;
        public BookmarkStart Start { get; }
        public BookmarkEnd End { get; }
        /// <summary>Removes both marks from the document.</summary>
        public void Delete()
        {
            RemoveMark(Start); RemoveMark(End);
        }
        private static void RemoveMark(Inline mark)
        {
            if (mark?.Parent == null) return;
            foreach (var list in ElementCollectionRegistry.ListsOf(mark.Parent)) if (list.Remove(mark)) break;
        }
    }

    /// <summary>The bookmarks of a document, by name or index.</summary>
    public class BookmarkCollection : IEnumerable<Bookmark>
    {
        private readonly List<Bookmark> _items = new List<Bookmark>();
        internal BookmarkCollection(DocumentModel doc)
        {
            var ends = doc.GetChildElements(true, ElementType.BookmarkEnd).Cast<BookmarkEnd>().ToList();
            foreach (BookmarkStart s in doc.GetChildElements(true, ElementType.BookmarkStart))
                _items.Add(new Bookmark(s, ends.FirstOrDefault(e => e.Name == s.Name)));
        }
        public int Count => _items.Count;
        public Bookmark this[int index] => _items[index];
        /// <summary>The bookmark of that name, or Nothing.</summary>
        public Bookmark this[string name] => _items.FirstOrDefault(b => string.Equals(b.Name, name, StringComparison.Ordinal));
        public IEnumerator<Bookmark> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    /// <summary>A table of contents (its entries are kept as paragraphs).</summary>
    public class TableOfEntries : Block
    {
        public TableOfEntries(DocumentModel document, FieldType fieldType = FieldType.TOC, string instructionText = null) : base(document)
        {
            // The fieldType argument is ignored, and the element is always built as a TOC.
            InstructionText = instructionText ?? "\\o \"1-3\" \\h \\z \\u";
            Entries = new BlockCollection(this);
        }
        public override ElementType ElementType => ElementType.TableOfEntries;
        public string InstructionText { get; set; }
        public BlockCollection Entries { get; }
        internal override IEnumerable<Element> Children => Entries;

        /// <summary>Rebuilds the entries from the document's heading paragraphs.</summary>
        public void Update()
        {
            // The entries are rebuilt as plain text paragraphs with no page numbers or links,
            // while GemBox's update fills in page numbers.
            Entries.Clear();
            foreach (Paragraph p in Document.GetChildElements(true, ElementType.Paragraph).ToList())
            {
                if (p.Parent == this) continue;
                var st = p.ParagraphFormat.Style;
                int level = st == null ? 0 : HeadingLevel(st.Name);
                if (level < 1 || level > 9) continue;
                var entry = new Paragraph(Document, p.TextContent.TrimEnd('\n'));
                var tocStyle = Document.Styles["toc " + level] as ParagraphStyle;
                if (tocStyle != null) entry.ParagraphFormat.Style = tocStyle;
                Entries.Add(entry);
            }
        }

        private static int HeadingLevel(string styleName)
        {
            if (styleName == null) return 0;
            var n = styleName.Trim().ToLowerInvariant();
            return n.StartsWith("heading ") && int.TryParse(n.Substring(8), out int l) ? l : 0;
        }

        protected override Element CloneCore(bool cloneChildren)
        {
            var t = new TableOfEntries(Document, FieldType.TOC, InstructionText);
            foreach (var b in Entries) t.Entries.Add((Block)b.Clone(true));
            return t;
        }
    }

    public enum SaveFormat { Docx, Docm, Txt, Pdf, Xps }
    public enum LoadFormat { Docx }

    /// <summary>How a file is read.</summary>
    public class LoadOptions
    {
        internal LoadOptions(LoadFormat format) { Format = format; }
        internal LoadFormat Format { get; }
        public static LoadOptions DocxDefault => new LoadOptions(LoadFormat.Docx);
    }

    /// <summary>How a file is written.</summary>
    public class SaveOptions
    {
        internal SaveOptions(SaveFormat format) { Format = format; }
        internal SaveFormat Format { get; }
        public static SaveOptions DocxDefault => new SaveOptions(SaveFormat.Docx);
        public static SaveOptions DocmDefault => new SaveOptions(SaveFormat.Docm);
        public static SaveOptions TxtDefault => new SaveOptions(SaveFormat.Txt);
        public static SaveOptions PdfDefault => new SaveOptions(SaveFormat.Pdf);
        public static SaveOptions XpsDefault => new SaveOptions(SaveFormat.Xps);
    }
}
