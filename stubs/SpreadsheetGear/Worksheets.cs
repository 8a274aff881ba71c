// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
using System;
using System.Collections;
using System.Collections.Generic;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    public interface ISheets : IEnumerable
    {
        int Count { get; }
        ISheet this[int index] { get; }
        ISheet this[string name] { get; }
        IWorkbook Workbook { get; }
    }

    public interface IWorksheets : IEnumerable
    {
        int Count { get; }
        IWorksheet this[int index] { get; }
        IWorksheet this[string name] { get; }
        IWorkbook Workbook { get; }
        IWorksheet Add();
        IWorksheet AddAfter(ISheet after);
        IWorksheet AddBefore(ISheet before);
    }
}

namespace SpreadsheetGear.Internal
{
    /// <summary>The worksheets of a workbook, in the order NPOI keeps them.</summary>
    internal sealed class WorksheetList : IWorksheets, ISheets
    {
        readonly Workbook workbook;
        public WorksheetList(Workbook workbook) { this.workbook = workbook; }

        public int Count => workbook.Book.NumberOfSheets;
        public IWorksheet this[int index] => workbook.Wrap(workbook.Book.GetSheetAt(index));
        public IWorksheet this[string name] => workbook.FindSheet(name);
        ISheet ISheets.this[int index] => this[index];
        ISheet ISheets.this[string name] => this[name];
        public IWorkbook Workbook => workbook;

        internal string NewName()
        {
            int n = Count + 1;
            while (workbook.Book.GetSheet("Sheet" + n) != null) n++;
            return "Sheet" + n;
        }

        public IWorksheet Add() => AddAt(Count);
        public IWorksheet AddAfter(ISheet after) => AddAt(after.Index + 1);
        public IWorksheet AddBefore(ISheet before) => AddAt(before.Index);

        internal IWorksheet AddAt(int position)
        {
            var sheet = workbook.Book.CreateSheet(NewName());
            workbook.Book.SetSheetOrder(sheet.SheetName, Math.Max(0, Math.Min(position, Count - 1)));
            workbook.Changed();
            var ws = workbook.Wrap(sheet);
            ws.Select();
            return ws;
        }

        public IEnumerator GetEnumerator() => workbook.SheetList.GetEnumerator();
    }
}
