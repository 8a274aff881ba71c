// Stand-in for Microsoft.Office.Interop.Excel (the Excel host program, which is not here):
// a plain in-process "Excel" that keeps its settings and its open workbooks; the workbooks'
// cells and files are handed to NPOI. Only the members the project calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>The Excel application: its window settings and its workbooks.</summary>
    [ProgId("Excel.Application")]
    public partial class Application
    {
        public Application() { Workbooks = new Workbooks(this); }

        public string Caption { get; set; } = "Microsoft Excel";
        /// <summary>Version of the stand-in, in Excel's "major.minor" form.</summary>
        public string Version => "16.0";
        public string Name => "Microsoft Excel";
        public bool Visible { get; set; }
        public bool UserControl { get; set; }
        public bool DisplayAlerts { get; set; } = true;
        public bool ScreenUpdating { get; set; } = true;
        public bool EnableEvents { get; set; } = true;
        public bool Interactive { get; set; } = true;
        public object StatusBar { get; set; } = false;
        public XlWindowState WindowState { get; set; } = XlWindowState.xlNormal;
        public XlCalculation Calculation { get; set; } = XlCalculation.xlCalculationAutomatic;
        public XlReferenceStyle ReferenceStyle { get; set; } = XlReferenceStyle.xlA1;
        public int Hwnd => 0;
        public Workbooks Workbooks { get; }
        /// <summary>One window per open workbook.</summary>
        public Windows Windows => new Windows(this);

        public Workbook ActiveWorkbook => Workbooks.Active;
        public dynamic ActiveSheet => ActiveWorkbook?.ActiveSheet;
        /// <summary>The window of the active workbook.</summary>
        public Window ActiveWindow => ActiveWorkbook == null ? null : ActiveWorkbook.Window;
        public Sheets Worksheets => ActiveWorkbook?.Worksheets;
        public Sheets Sheets => ActiveWorkbook?.Worksheets;
        public Range ActiveCell => ((Worksheet)ActiveSheet)?.Cells.GetItem(1, 1);
        public dynamic Selection => ((Worksheet)ActiveSheet)?.SelectedRange;
        public Range Cells => ((Worksheet)ActiveSheet)?.Cells;
        public Range get_Range(object cell1, object cell2 = null) => ((Worksheet)ActiveSheet)?.get_Range(cell1, cell2);
        /// <summary>The active sheet's cells; index it with addresses: Range("A1") / Range["A1", "B2"].</summary>
        public Range Range => ((Worksheet)ActiveSheet)?.Range;

        /// <summary>Excel would come to the front; the stand-in has no window.</summary>
        public void Activate() { }

        /// <summary>Closes every workbook without saving.</summary>
        public void Quit()
        {
            foreach (var wb in new List<Workbook>(Workbooks.Items)) wb.Close(false);
        }

        public void Calculate()
        {
            foreach (var wb in Workbooks.Items) wb.Calculate();
        }

        /// <summary>Runs a macro of a workbook: the stand-in has no VBA engine, so it fails as Excel does for an unknown macro.</summary>
        public object Run(object macro, params object[] args)
        {
            throw new COMException("Cannot run the macro '" + macro + "'. The macro may not be available in this workbook.");
        }

        public Range Union(Range arg1, Range arg2, params object[] more) => arg1.UnionWith(arg2);
        public Range Intersect(Range arg1, Range arg2, params object[] more) => arg1.IntersectWith(arg2);
    }

    /// <summary>The Excel application class as created with New.</summary>
    [ProgId("Excel.Application")]
    public class ApplicationClass : Application { }

    /// <summary>The open workbooks of an application.</summary>
    public class Workbooks : IEnumerable
    {
        private readonly Application _app;
        internal readonly List<Workbook> Items = new List<Workbook>();
        internal Workbook Active;

        internal Workbooks(Application app) { _app = app; }

        public int Count => Items.Count;
        public Application Application => _app;
        public Application Parent => _app;

        /// <summary>1-based index or workbook name.</summary>
        public Workbook this[object index]
        {
            get
            {
                if (index is string name)
                    return Items.Find(w => string.Equals(w.Name, name, StringComparison.OrdinalIgnoreCase))
                           ?? throw new COMException("Subscript out of range");
                return Items[Convert.ToInt32(index) - 1];
            }
        }

        /// <summary>Opens a workbook file (xlsx, xls) through NPOI.</summary>
        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null, object Password = null,
            object WriteResPassword = null, object IgnoreReadOnlyRecommended = null, object Origin = null, object Delimiter = null,
            object Editable = null, object Notify = null, object Converter = null, object AddToMru = null, object Local = null, object CorruptLoad = null)
        {
            var wb = Workbook.Load(_app, Filename);
            Items.Add(wb);
            Active = wb;
            _app.OnWorkbookActivate(wb);
            return wb;
        }

        /// <summary>Adds a new workbook with one sheet, or a copy of the template file named.</summary>
        public Workbook Add(object Template = null)
        {
            var wb = Template is string path && System.IO.File.Exists(path) ? Workbook.Load(_app, path, asTemplate: true) : Workbook.CreateNew(_app, Items.Count + 1);
            Items.Add(wb);
            Active = wb;
            _app.OnWorkbookActivate(wb);
            return wb;
        }

        public void Close()
        {
            foreach (var wb in new List<Workbook>(Items)) wb.Close(false);
        }

        internal void Remove(Workbook wb)
        {
            Items.Remove(wb);
            if (Active == wb) Active = Items.Count > 0 ? Items[Items.Count - 1] : null;
        }

        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }
}

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>A workbook window.</summary>
    public class Window
    {
        internal Window(Workbook wb) { Workbook = wb; }
        internal Workbook Workbook { get; }
        private string _caption;
        public dynamic Caption { get => _caption ?? Workbook.Name; set => _caption = System.Convert.ToString(value); }
        public bool Visible { get; set; } = true;
        public XlWindowState WindowState { get; set; } = XlWindowState.xlNormal;
        public int SplitRow { get; set; }
        public int SplitColumn { get; set; }
        /// <summary>Freezes the panes at SplitRow / SplitColumn of the active sheet.</summary>
        public bool FreezePanes
        {
            get => _frozen;
            set
            {
                _frozen = value;
                var ws = Workbook.ActiveSheet as Worksheet;
                if (ws != null) ws.Sheet.CreateFreezePane(value ? SplitColumn : 0, value ? SplitRow : 0);
            }
        }
        private bool _frozen;
        public bool DisplayGridlines { get; set; } = true;
        public dynamic Zoom { get; set; } = 100;
        public void Activate() => Workbook.Activate();
    }

    /// <summary>The windows of the application: one per open workbook.</summary>
    public class Windows : IEnumerable
    {
        private readonly Application _app;
        internal Windows(Application app) { _app = app; }
        public int Count => _app.Workbooks.Count;
        public Window this[object index] => _app.Workbooks[index].Window;
        public IEnumerator GetEnumerator() { foreach (Workbook wb in _app.Workbooks) yield return wb.Window; }
    }
}
