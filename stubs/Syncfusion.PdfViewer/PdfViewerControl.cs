// Stand-in for the Syncfusion PdfViewer control for Windows Forms (outside code, paid licence, not
// served). No PDF renderer is rebuilt: Load reads the text lines of the plain PDF that the
// DocToPDFConverter stand-in writes, and PrintDocument prints those lines.
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.PdfViewer
{
    public class PdfViewerControl : Control
    {
        private readonly List<string> lines = new List<string>();
        private PrintDocument printDocument;

        public void Load(string fileName)
        {
            lines.Clear();
            string text = File.ReadAllText(fileName, Encoding.GetEncoding(1252));
            foreach (Match match in Regex.Matches(text, @"\(((?:\\.|[^\\)])*)\) Tj"))
            {
                lines.Add(Regex.Replace(match.Groups[1].Value, @"\\(.)", "$1"));
            }
            printDocument = new PrintDocument();
            int next = 0;
            printDocument.BeginPrint += (s, e) => next = 0;
            printDocument.PrintPage += (s, e) =>
            {
                using (Font font = new Font(FontFamily.GenericSansSerif, 9f))
                {
                    float y = e.MarginBounds.Top;
                    while (next < lines.Count && y + font.Height <= e.MarginBounds.Bottom)
                    {
                        e.Graphics.DrawString(lines[next++], font, Brushes.Black, e.MarginBounds.Left, y);
                        y += font.Height;
                    }
                }
                e.HasMorePages = next < lines.Count;
            };
        }

        public PrintDocument PrintDocument { get { return printDocument; } }
    }
}
