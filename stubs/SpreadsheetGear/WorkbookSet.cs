// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    public interface IWorkbookSet
    {
        IWorkbooks Workbooks { get; }
        Calculation Calculation { get; set; }
        CultureInfo Culture { get; }
        IWorkbook ActiveWorkbook { get; }
        bool BackgroundCalculation { get; set; }
        int MaxChange { get; set; }
        void Calculate();
        void CalculateFull();
        void CalculateFullRebuild();
        bool HasLock { get; }
        string StartupPath { get; set; }
        string AltStartupPath { get; set; }
        string LibraryPath { get; set; }
        int MaxRows { get; }
        int MaxColumns { get; }
        ReferenceStyle ReferenceStyle { get; set; }
        void GetLock();
        void ReleaseLock();
        void BeginUpdate();
        void EndUpdate();
        void Add(CustomFunctions.Function function);
    }

    public interface IWorkbooks : IEnumerable
    {
        int Count { get; }
        IWorkbook this[int index] { get; }
        IWorkbook this[string name] { get; }
        IWorkbookSet WorkbookSet { get; }
        IWorkbook Add();
        IWorkbook Open(string fileName);
        IWorkbook Open(string fileName, string password);
        IWorkbook OpenFromMemory(byte[] bytes);
        IWorkbook OpenFromStream(Stream stream);
        void Close();
    }
}

namespace SpreadsheetGear.Internal
{
    internal sealed class WorkbookSet : IWorkbookSet
    {
        readonly Workbooks workbooks;
        readonly object lockObject = new object();
        Calculation calculation = Calculation.Automatic;

        public WorkbookSet(CultureInfo culture) { Culture = culture; workbooks = new Workbooks(this); Functions = new SetFunctions(this); }

        public IWorkbooks Workbooks => workbooks;
        internal List<Workbook> List => workbooks.List;
        public CultureInfo Culture { get; }
        Workbook active;
        public IWorkbook ActiveWorkbook => active != null && workbooks.List.Contains(active) ? active : (workbooks.List.Count > 0 ? workbooks.List[workbooks.List.Count - 1] : null);
        internal void ActiveChanged(Workbook workbook) => active = workbook;
        public bool BackgroundCalculation { get; set; }
        public int MaxChange { get; set; }

        public Calculation Calculation
        {
            get => calculation;
            set { bool wasManual = calculation == Calculation.Manual; calculation = value; if (wasManual && value != Calculation.Manual) Calculate(); }
        }

        public void Calculate() { foreach (var wb in workbooks.List) wb.CalculateAll(); }
        /// <summary>
        /// Calculate here already recomputes every formula cell in every workbook, so CalculateFull
        /// and CalculateFullRebuild do exactly the same work in this stub. In SpreadsheetGear they
        /// differ: CalculateFull recalculates all formulas rather than only those needing it, and
        /// CalculateFullRebuild also rebuilds the dependency information first.
        /// </summary>
        public void CalculateFull() => Calculate();
        public void CalculateFullRebuild() => Calculate();

        public void GetLock() => Monitor.Enter(lockObject);
        public void ReleaseLock() { if (Monitor.IsEntered(lockObject)) Monitor.Exit(lockObject); }
        public bool HasLock => Monitor.IsEntered(lockObject);
        /// <summary>Takes the lock if it comes free within the time (a view painting while another thread works).</summary>
        internal bool TryLock(int milliseconds) => Monitor.TryEnter(lockObject, milliseconds);
        public string StartupPath { get; set; } = "";
        public string AltStartupPath { get; set; } = "";
        public string LibraryPath { get; set; } = "";
        public int MaxRows => Ref.MaxRow + 1;
        public int MaxColumns => Ref.MaxColumn + 1;
        public ReferenceStyle ReferenceStyle { get; set; } = ReferenceStyle.A1;

        /// <summary>While above zero, views of this set do not repaint.</summary>
        internal int UpdateDepth;
        public void BeginUpdate() => UpdateDepth++;
        public void EndUpdate() { if (UpdateDepth > 0) UpdateDepth--; if (UpdateDepth == 0) Updated?.Invoke(this, EventArgs.Empty); }
        internal event EventHandler Updated;

        internal readonly SetFunctions Functions;
        /// <summary>The command manager the program made for this set (Nothing: each view has its own).</summary>
        internal Commands.CommandManager CommandManager;
        public void Add(CustomFunctions.Function function)
        {
            Functions.Add(function);
            foreach (var wb in workbooks.List) wb.NeedsRecalc = true;
        }
    }

    internal sealed class Workbooks : IWorkbooks
    {
        internal readonly List<Workbook> List = new List<Workbook>();
        readonly WorkbookSet set;
        int created;

        public Workbooks(WorkbookSet set) { this.set = set; }

        public int Count => List.Count;
        public IWorkbook this[int index] => List[index];
        public IWorkbook this[string name] => List.Find(w => string.Equals(w.Name, name, StringComparison.OrdinalIgnoreCase) || string.Equals(w.FullName, name, StringComparison.OrdinalIgnoreCase));
        public IWorkbookSet WorkbookSet => set;

        public IWorkbook Add()
        {
            created++;
            var wb = new Workbook(set, null, "Book" + created);
            List.Add(wb);
            return wb;
        }

        public IWorkbook Open(string fileName) => Open(fileName, null);

        public IWorkbook Open(string fileName, string password)
        {
            var wb = Workbook.Load(set, File.ReadAllBytes(fileName), fileName, password);
            List.Add(wb);
            return wb;
        }

        public IWorkbook OpenFromMemory(byte[] bytes)
        {
            var wb = Workbook.Load(set, bytes, null);
            List.Add(wb);
            return wb;
        }

        public IWorkbook OpenFromStream(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            return OpenFromMemory(ms.ToArray());
        }

        public void Close() { foreach (var wb in List.ToArray()) wb.Close(); }

        public IEnumerator GetEnumerator() => List.ToArray().GetEnumerator();
    }
}
