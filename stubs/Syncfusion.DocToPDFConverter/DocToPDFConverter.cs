// Stand-in for Syncfusion DocToPDFConverter (outside code, paid licence, not served). A page
// renderer is not rebuilt here: the document's paragraphs and table rows are written as plain
// text lines into a simple PDF (Helvetica, one line per paragraph or row).
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Syncfusion.DocIO.DLS;
using Syncfusion.Pdf;

namespace Syncfusion.DocToPDFConverter
{
    public class DocToPDFConverter
    {
        public PdfDocument ConvertToPDF(WordDocument document)
        {
            List<string> lines = new List<string>();
            foreach (WSection section in document.Sections)
            {
                foreach (object item in section.Body.Items)
                {
                    WTable table = item as WTable;
                    if (table == null)
                    {
                        lines.Add(((WParagraph)item).Text);
                        continue;
                    }
                    foreach (WTableRow row in table.Rows)
                    {
                        lines.Add(string.Join(" | ", row.Cells.Select(c => string.Join(" ", c.Paragraphs.Select(p => p.Text)))));
                    }
                }
            }
            return new PdfDocument(lines);
        }
    }
}

namespace Syncfusion.Pdf
{
    public class PdfDocument
    {
        private const int LinesPerPage = 60;
        private readonly List<string> lines;

        public PdfDocument(List<string> lines) { this.lines = lines; }

        public void Save(string fileName)
        {
            List<string> objects = new List<string>();
            List<List<string>> pages = new List<List<string>>();
            for (int i = 0; i < lines.Count || pages.Count == 0; i += LinesPerPage)
            {
                pages.Add(lines.Skip(i).Take(LinesPerPage).ToList());
            }
            // 1 catalog, 2 page tree, 3 font, then a page and its content stream for each page.
            objects.Add("<< /Type /Catalog /Pages 2 0 R >>");
            objects.Add("<< /Type /Pages /Kids [" + string.Join(" ", pages.Select((p, i) => (4 + 2 * i) + " 0 R")) + "] /Count " + pages.Count + " >>");
            objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>");
            for (int i = 0; i < pages.Count; i++)
            {
                StringBuilder content = new StringBuilder("BT /F1 9 Tf 40 800 Td 12 TL\n");
                foreach (string line in pages[i])
                {
                    content.Append('(').Append(Escape(line)).Append(") Tj T*\n");
                }
                content.Append("ET");
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (5 + 2 * i) + " 0 R >>");
                objects.Add("<< /Length " + Encoding.GetEncoding(1252).GetByteCount(content.ToString()) + " >>\nstream\n" + content + "\nendstream");
            }

            Encoding encoding = Encoding.GetEncoding(1252);
            using (MemoryStream stream = new MemoryStream())
            {
                List<long> offsets = new List<long>();
                Write(stream, encoding, "%PDF-1.4\n");
                for (int i = 0; i < objects.Count; i++)
                {
                    offsets.Add(stream.Position);
                    Write(stream, encoding, (i + 1) + " 0 obj\n" + objects[i] + "\nendobj\n");
                }
                long xref = stream.Position;
                StringBuilder table = new StringBuilder("xref\n0 " + (objects.Count + 1) + "\n0000000000 65535 f \n");
                foreach (long offset in offsets)
                {
                    table.Append(offset.ToString("D10", CultureInfo.InvariantCulture)).Append(" 00000 n \n");
                }
                table.Append("trailer\n<< /Size " + (objects.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
                Write(stream, encoding, table.ToString());
                File.WriteAllBytes(fileName, stream.ToArray());
            }
        }

        private static string Escape(string text)
        {
            return (text ?? string.Empty).Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)").Replace("\r", " ").Replace("\n", " ");
        }

        private static void Write(Stream stream, Encoding encoding, string text)
        {
            byte[] bytes = encoding.GetBytes(text);
            stream.Write(bytes, 0, bytes.Length);
        }
    }
}
