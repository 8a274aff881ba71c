using System;
using System.IO;
using QDAPI;
using Stimulsoft.Report;
using Stimulsoft.Report.Dictionary;

namespace LorsaTro.Ui.Scenarios
{
    internal partial class BIGenerator
    {
        /// <summary>
        /// Points the QDV Excel database of a Stimulsoft report at a data source file, renders the report and
        /// exports it to the destination file (PDF for ".pdf", Excel for ".xlsx").
        /// </summary>
        /// <param name="fullPathToReport"> The Stimulsoft report (.mrt). </param>
        /// <param name="fullPathToDataSource"> The data source file (.xlsx). </param>
        /// <param name="exportResultToFile"> The file to create. </param>
        /// <returns> An error message, or empty when the file was created. </returns>
        public string CreateStimulsoftReportFileFromDataSource(string fullPathToReport, string fullPathToDataSource,
            string exportResultToFile)
        {
            StiExportFormat exportFormat;
            switch (Path.GetExtension(exportResultToFile).ToLower())
            {
                case ".pdf":
                    exportFormat = StiExportFormat.Pdf;
                    break;
                case ".xlsx":
                    exportFormat = StiExportFormat.Excel2007;
                    break;
                default:
                    return string.Format(LorsaTro.Ui.Properties.Resources.WrongExtension, Path.GetFileName(exportResultToFile));
            }

            StiReport theReport = new StiReport();
            try
            {
                theReport.Load(fullPathToReport);
                string databaseName = clQDVAnalytics.GetQDVDatabaseNameFromReport(theReport);
                StiExcelDatabase excelDatabase = null;
                if (!string.IsNullOrEmpty(databaseName))
                {
                    excelDatabase = theReport.Dictionary.Databases[databaseName] as StiExcelDatabase;
                }
                if (excelDatabase == null)
                {
                    return string.Format(LorsaTro.Ui.Properties.Resources.NoValidExcelSourceInReport, Path.GetFileName(fullPathToReport));
                }
                excelDatabase.PathData = fullPathToDataSource;
                theReport.Render(false);
                theReport.ExportDocument(exportFormat, exportResultToFile);
                return "";
            }
            catch (Exception ex)
            {
                return string.Format(LorsaTro.Ui.Properties.Resources.ErrorAttemptingToDisplayReport,
                           fullPathToReport, fullPathToDataSource) +
                       " " + ex.Message;
            }
            finally
            {
                Stimulsoft.Report.Dashboard.StiCacheCleaner.Clean(theReport);
                theReport.Dispose();
            }
        }
    }
}
