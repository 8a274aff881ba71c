// Stands in for the converter program (LorsaTroConverter.exe beside the program), which is in none of the parts:
// the estimate window starts it (017 Common.OpenConverter) to import a workbook into the BoQ or the minutes, or to
// update the estimate with a new BoQ. The stand-in imports nothing: it shows what it was handed.
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml.Linq;
using NPOI.SS.UserModel;

namespace LorsaTroConverter
{
    public static class Program
    {
        /// <summary>
        /// LorsaTroConverter.exe context estimate workbook dtoFile: the context ("ImportToWBS", "ImportToMinutes",
        /// "UpdateWithNewBoQ"), the estimate file, the workbook to import and the EstimateDTO file (XML; empty when none).
        /// </summary>
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length != 4)
            {
                MessageBox.Show("Usage: LorsaTroConverter.exe context estimate workbook dtoFile", "Converter");
                return 2;
            }

            var text = new StringBuilder();
            text.AppendLine("The converter is a stand-in: it imports nothing.");
            text.AppendLine("Context: " + args[0]);
            text.AppendLine("Estimate: " + args[1]);
            text.AppendLine("Workbook: " + args[2]);
            try
            {
                using (var workbook = WorkbookFactory.Create(args[2], null, true))
                {
                    text.AppendLine("Sheets: " + string.Join(", ", Enumerable.Range(0, workbook.NumberOfSheets).Select(workbook.GetSheetName)));
                }
            }
            catch (Exception ex)
            {
                text.AppendLine("Sheets: the workbook cannot be read (" + ex.Message + ")");
            }

            if (string.IsNullOrEmpty(args[3]))
            {
                text.AppendLine("Tasks: no EstimateDTO file");
            }
            else
            {
                // the serialized QDAPI.EstimateDTO: <EstimateDTO><Tasks><TaskDTO>...</TaskDTO>...</Tasks></EstimateDTO>
                var tasks = XDocument.Load(args[3]).Root.Element("Tasks");
                text.AppendLine("Tasks: " + (tasks == null ? 0 : tasks.Elements().Count()));
            }

            Console.Write(text);
            MessageBox.Show(text.ToString(), "Converter");
            return 0;
        }
    }
}
