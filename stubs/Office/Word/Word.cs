// Stand-in for Microsoft.Office.Interop.Word (the Word host program, which is not here): a
// plain in-process "Word" that opens, creates and saves .docx/.docm files (their bytes are
// kept; new documents are made with DocumentFormat.OpenXml) and exports them as PDF through the
// GemBox.Document stand-in. It runs no macros and has no XPS filter: those calls fail as Word
// does when the feature is absent.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveFormat { wdFormatDocument = 0, wdFormatTemplate = 1, wdFormatText = 2, wdFormatRTF = 6, wdFormatXMLDocument = 12, wdFormatXMLDocumentMacroEnabled = 13, wdFormatDocumentDefault = 16, wdFormatPDF = 17, wdFormatXPS = 18 }
    public enum WdMailMergeMainDocType { wdNotAMergeDocument = -1, wdFormLetters = 0, wdMailingLabels = 1, wdEnvelopes = 2, wdCatalog = 3, wdEMail = 4 }
    public enum WdExportFormat { wdExportFormatPDF = 17, wdExportFormatXPS = 18 }
    public enum WdExportOptimizeFor { wdExportOptimizeForPrint = 0, wdExportOptimizeForOnScreen = 1 }
    public enum WdExportRange { wdExportAllDocument = 0, wdExportSelection = 1, wdExportCurrentPage = 2, wdExportFromTo = 3 }
    public enum WdExportItem { wdExportDocumentContent = 0, wdExportDocumentWithMarkup = 7 }
    public enum WdExportCreateBookmarks { wdExportCreateNoBookmarks = 0, wdExportCreateHeadingBookmarks = 1, wdExportCreateWordBookmarks = 2 }

    /// <summary>The Word application: its window settings and its documents.</summary>
    [ProgId("Word.Application")]
    public class Application
    {
        public Application() { Documents = new Documents(this); }

        public string Caption { get; set; } = "Microsoft Word";
        /// <summary>Version of the stand-in, in Word's "major.minor" form.</summary>
        public string Version => "16.0";
        public string Name => "Microsoft Word";
        public bool Visible { get; set; }
        public bool ScreenUpdating { get; set; } = true;
        public object DisplayAlerts { get; set; } = 0;
        public Documents Documents { get; }
        public Document ActiveDocument => Documents.Active ?? throw new COMException("This command is not available because no document is open.");

        public void Activate() { }

        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            foreach (var d in new List<Document>(Documents.Items)) d.Close(SaveChanges);
        }

        /// <summary>Runs a macro: the stand-in has no VBA engine, so it fails as Word does for an unknown macro.</summary>
        public object Run(string MacroName, params object[] args)
        {
            throw new COMException("Unable to run the specified macro: " + MacroName);
        }
    }

    /// <summary>The Word application class as created with New.</summary>
    [ProgId("Word.Application")]
    public class ApplicationClass : Application { }

    /// <summary>The open documents.</summary>
    public class Documents : IEnumerable
    {
        private readonly Application _app;
        internal readonly List<Document> Items = new List<Document>();
        internal Document Active;
        internal Documents(Application app) { _app = app; }

        public int Count => Items.Count;
        public Document this[object index] => index is string name ? Items.Find(d => d.Name == name || d.FullName == name) : Items[Convert.ToInt32(index) - 1];

        /// <summary>Opens a Word file (its bytes are read; they are written back by Save/SaveAs).</summary>
        public Document Open(object FileName, object ConfirmConversions = null, object ReadOnly = null, object AddToRecentFiles = null,
            object PasswordDocument = null, object PasswordTemplate = null, object Revert = null, object WritePasswordDocument = null,
            object WritePasswordTemplate = null, object Format = null, object Encoding = null, object Visible = null, object OpenAndRepair = null,
            object DocumentDirection = null, object NoEncodingDialog = null, object XMLTransform = null)
        {
            string path = System.IO.Path.GetFullPath(Convert.ToString(FileName));
            if (!File.Exists(path)) throw new COMException("Sorry, we couldn't find your file. " + path);
            var doc = new Document(_app, path, File.ReadAllBytes(path));
            Items.Add(doc);
            Active = doc;
            return doc;
        }

        /// <summary>A new document: a copy of the template file named, or an empty document.</summary>
        public Document Add(object Template = null, object NewTemplate = null, object DocumentType = null, object Visible = null)
        {
            byte[] bytes = Template is string t && File.Exists(t) ? File.ReadAllBytes(t) : Document.EmptyDocx();
            var doc = new Document(_app, "Document" + (Items.Count + 1), bytes);
            Items.Add(doc);
            Active = doc;
            return doc;
        }

        internal void Remove(Document d) { Items.Remove(d); if (Active == d) Active = Items.Count > 0 ? Items[Items.Count - 1] : null; }
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    /// <summary>An open document: its file name and content.</summary>
    public class Document
    {
        private readonly Application _app;
        private byte[] _content;
        private string _fullName;

        internal Document(Application app, string fullName, byte[] content)
        {
            _app = app; _fullName = fullName; _content = content;
            MailMerge = new MailMerge();
            TablesOfContents = new TablesOfContents();
        }

        internal static byte[] EmptyDocx()
        {
            using (var ms = new MemoryStream())
            {
                using (var pkg = WordprocessingDocument.Create(ms, WordprocessingDocumentType.Document))
                {
                    var main = pkg.AddMainDocumentPart();
                    main.Document = new W.Document(new W.Body(new W.Paragraph()));
                    main.Document.Save();
                }
                return ms.ToArray();
            }
        }

        public Application Application => _app;
        public string FullName => _fullName;
        public string Name => System.IO.Path.GetFileName(_fullName);
        public string Path => System.IO.Path.GetDirectoryName(_fullName) ?? "";
        public bool Saved { get; set; } = true;
        public MailMerge MailMerge { get; }
        public TablesOfContents TablesOfContents { get; }

        public void Activate() { _app.Documents.Active = this; }

        public void Save()
        {
            if (!System.IO.Path.IsPathRooted(_fullName)) throw new COMException("The document has never been saved: use SaveAs.");
            File.WriteAllBytes(_fullName, _content);
            Saved = true;
        }

        /// <summary>Writes the document under a new name; macro-enabled and plain Open XML are both written as the package kept.</summary>
        public void SaveAs(object FileName = null, object FileFormat = null, object LockComments = null, object Password = null,
            object AddToRecentFiles = null, object WritePassword = null, object ReadOnlyRecommended = null, object EmbedTrueTypeFonts = null,
            object SaveNativePictureFormat = null, object SaveFormsData = null, object SaveAsAOCELetter = null, object Encoding = null,
            object InsertLineBreaks = null, object AllowSubstitutions = null, object LineEnding = null, object AddBiDiMarks = null)
        {
            int format = FileFormat == null ? (int)WdSaveFormat.wdFormatDocumentDefault : Convert.ToInt32(FileFormat);
            if (format == (int)WdSaveFormat.wdFormatPDF || format == (int)WdSaveFormat.wdFormatXPS)
                ExportAsFixedFormat(Convert.ToString(FileName), (WdExportFormat)format);
            string path = System.IO.Path.GetFullPath(Convert.ToString(FileName));
            File.WriteAllBytes(path, _content);
            _fullName = path;
            Saved = true;
        }
        public void SaveAs2(object FileName = null, object FileFormat = null) => SaveAs(FileName, FileFormat);

        /// <summary>Exports the document as PDF (its text, laid out by the GemBox.Document stand-in); XPS is not available.</summary>
        public void ExportAsFixedFormat(string OutputFileName, WdExportFormat ExportFormat, bool OpenAfterExport = false,
            WdExportOptimizeFor OptimizeFor = WdExportOptimizeFor.wdExportOptimizeForPrint, WdExportRange Range = WdExportRange.wdExportAllDocument,
            int From = 1, int To = 1, WdExportItem Item = WdExportItem.wdExportDocumentContent, bool IncludeDocProps = false, bool KeepIRM = true,
            WdExportCreateBookmarks CreateBookmarks = WdExportCreateBookmarks.wdExportCreateNoBookmarks, bool DocStructureTags = true,
            bool BitmapMissingFonts = true, bool UseISO19005_1 = false, object FixedFormatExtClassPtr = null)
        {
            if (ExportFormat != WdExportFormat.wdExportFormatPDF)
                throw new COMException("The export to XPS is not available: Word's XPS export filter is not installed.");
            GemBox.Document.DocumentModel model;
            using (var ms = new MemoryStream(_content)) model = GemBox.Document.DocumentModel.Load(ms, GemBox.Document.LoadOptions.DocxDefault);
            model.Save(OutputFileName, GemBox.Document.SaveOptions.PdfDefault);
        }

        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            if (SaveChanges is bool save && save) Save();
            _app.Documents.Remove(this);
        }
    }

    /// <summary>The mail-merge settings of a document (the data source is recorded, not merged).</summary>
    public class MailMerge
    {
        public WdMailMergeMainDocType MainDocumentType { get; set; } = WdMailMergeMainDocType.wdNotAMergeDocument;
        public string DataSourceName { get; private set; } = "";
        public string DataSourceQuery { get; private set; } = "";

        public void OpenDataSource(string Name, object Format = null, object ConfirmConversions = null, object ReadOnly = null, object LinkToSource = null,
            object AddToRecentFiles = null, object PasswordDocument = null, object PasswordTemplate = null, object Revert = null,
            object WritePasswordDocument = null, object WritePasswordTemplate = null, object Connection = null, object SQLStatement = null,
            object SQLStatement1 = null, object OpenExclusive = null, object SubType = null)
        {
            if (!File.Exists(Name)) throw new COMException("Word could not find the data source " + Name);
            DataSourceName = Name;
            DataSourceQuery = Convert.ToString(SQLStatement) + Convert.ToString(SQLStatement1);
        }
    }

    /// <summary>A table of contents of a document (its entries are left as the file has them).</summary>
    public class TableOfContents
    {
        public void Update() { }
        public void UpdatePageNumbers() { }
    }

    /// <summary>The tables of contents of a document.</summary>
    public class TablesOfContents : IEnumerable
    {
        private readonly List<TableOfContents> _items = new List<TableOfContents>();
        public int Count => _items.Count;
        public TableOfContents this[int index] => _items[index - 1];
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }
}
