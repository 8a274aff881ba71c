// Stand-in for the rendering and export of Stimulsoft.Report.StiReport (Stimulsoft reporting engine; a renderer,
// not rebuilt): the "rendered" report is the tables of its data sources; exporting writes them plainly, one
// sheet per table in an .xlsx workbook (NPOI), or their rows as text lines in a PDF (the GemBox stand-in).
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using NPOI.XSSF.UserModel;

namespace Stimulsoft.Report
{
    public enum StiExportFormat { Pdf, Excel2007 }

    public partial class StiReport
    {
        private List<DataTable> _renderedTables;

        /// <summary>Gathers the data the report shows (its data sources' tables) for the export.</summary>
        public void Render(bool showProgress)
        {
            _renderedTables = CollectTables(new List<string>());
        }

        /// <summary>Writes the rendered report to a file in the given format.</summary>
        public void ExportDocument(StiExportFormat format, string file)
        {
            if (_renderedTables == null) Render(false);
            if (format == StiExportFormat.Excel2007)
            {
                var workbook = new XSSFWorkbook();
                foreach (var table in _renderedTables)
                {
                    var sheet = workbook.CreateSheet(string.IsNullOrEmpty(table.TableName) ? "Sheet" + (workbook.NumberOfSheets + 1) : table.TableName);
                    var header = sheet.CreateRow(0);
                    for (int c = 0; c < table.Columns.Count; c++) header.CreateCell(c).SetCellValue(table.Columns[c].ColumnName);
                    for (int r = 0; r < table.Rows.Count; r++)
                    {
                        var row = sheet.CreateRow(r + 1);
                        for (int c = 0; c < table.Columns.Count; c++)
                        {
                            var value = table.Rows[r][c];
                            if (value is double || value is int || value is decimal || value is float || value is long) row.CreateCell(c).SetCellValue(System.Convert.ToDouble(value));
                            else row.CreateCell(c).SetCellValue(System.Convert.ToString(value));
                        }
                    }
                }
                if (workbook.NumberOfSheets == 0) workbook.CreateSheet(string.IsNullOrEmpty(ReportName) ? "Report" : ReportName);
                using (var stream = File.Create(file)) workbook.Write(stream);
            }
            else
            {
                var document = new GemBox.Document.DocumentModel();
                var section = new GemBox.Document.Section(document);
                document.Sections.Add(section);
                section.Blocks.Add(new GemBox.Document.Paragraph(document, ReportName ?? ""));
                foreach (var table in _renderedTables)
                {
                    section.Blocks.Add(new GemBox.Document.Paragraph(document, table.TableName));
                    section.Blocks.Add(new GemBox.Document.Paragraph(document, string.Join("\t", table.Columns.Cast<DataColumn>().Select(c => c.ColumnName))));
                    foreach (DataRow row in table.Rows)
                        section.Blocks.Add(new GemBox.Document.Paragraph(document, string.Join("\t", row.ItemArray.Select(v => System.Convert.ToString(v)))));
                }
                document.Save(file, GemBox.Document.SaveOptions.PdfDefault);
            }
        }
    }
}
