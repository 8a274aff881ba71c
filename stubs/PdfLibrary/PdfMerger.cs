// Stand-in for SmartSoft.PdfLibrary (the PDF library the reports use to join page files):
// PdfMerger.MergeFiles puts the pages of several PDF files, in order, into one PDF. The work
// is handed to PDFsharp.
using System.Collections.Generic;
using System.IO;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;

namespace SmartSoft.PdfLibrary
{
    /// <summary>Joins PDF files.</summary>
    public static class PdfMerger
    {
        /// <summary>The pages of every file, in the order given, as one PDF file.</summary>
        public static byte[] MergeFiles(List<byte[]> sourceFiles)
        {
            using (var output = new PdfDocument())
            {
                foreach (var bytes in sourceFiles)
                {
                    if (bytes == null || bytes.Length == 0) continue;
                    using (var input = PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Import))
                        foreach (PdfPage page in input.Pages) output.AddPage(page);
                }
                using (var ms = new MemoryStream())
                {
                    output.Save(ms, false);
                    return ms.ToArray();
                }
            }
        }
    }
}
