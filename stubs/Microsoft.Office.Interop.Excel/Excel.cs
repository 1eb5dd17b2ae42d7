// Stand-in for the Office Excel interop (Microsoft.Office.Interop.Excel): Excel itself is a host program
// that can't be had here. It keeps the workbook in memory (sheets, cells, ranges) and SaveAs writes the
// sheets as tab separated text, one block per sheet. Only the members the callers use.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlFileFormat { xlWorkbookNormal = -4143 }
    public enum XlSaveAsAccessMode { xlExclusive = 3 }
    public enum XlLineStyle { xlContinuous = 1 }
    public enum XlHAlign { xlHAlignLeft = -4131, xlHAlignCenter = -4108 }
    public enum XlReferenceStyle { xlA1 = 1 }

    public class Window
    {
        public bool DisplayGridlines { get; set; } = true;
    }

    /// <summary>gives Application its own Application property (a member can't have the name of its class)</summary>
    public class _Application
    {
        public Application Application => (Application)this;
    }

    public class Application : _Application
    {
        public Application() { Workbooks = new Workbooks(this); ActiveWindow = new Window(); }
        public Workbooks Workbooks { get; }
        public Window ActiveWindow { get; }
        public bool DisplayAlerts { get; set; } = true;
        public void Quit() { }
    }

    public class Workbooks
    {
        private readonly Application m_App;
        internal Workbooks(Application app) { m_App = app; }
        public Workbook Add(object Template) { return new Workbook(m_App); }
    }

    public class Workbook
    {
        internal Workbook(Application app)
        {
            Application = app;
            Sheets = new Sheets(this);
            Sheets.Add(null, null, null, null);
        }
        public Application Application { get; }
        public Sheets Sheets { get; }
        public bool DoNotPromptForConvert { get; set; }
        public bool CheckCompatibility { get; set; }

        public void SaveAs(object Filename, object FileFormat, object Password, object WriteResPassword, object ReadOnlyRecommended,
                           object CreateBackup, XlSaveAsAccessMode AccessMode, object ConflictResolution, object AddToMru,
                           object TextCodepage, object TextVisualLayout, object Local)
        {
            StringBuilder sb = new StringBuilder();
            foreach (Worksheet ws in Sheets.List)
            {
                sb.AppendLine("[" + ws.Name + "]");
                ws.WriteTo(sb);
            }
            File.WriteAllText(Filename.ToString(), sb.ToString(), Encoding.UTF8);
        }

        public void Close(object SaveChanges, object Filename, object RouteWorkbook) { }
    }

    public class Sheets
    {
        private readonly Workbook m_Book;
        internal readonly List<Worksheet> List = new List<Worksheet>();
        internal Sheets(Workbook book) { m_Book = book; }
        public int Count => List.Count;
        /// <summary>1-based, as in Excel</summary>
        public Worksheet this[object Index] => List[Convert.ToInt32(Index) - 1];

        public object Add(object Before, object After, object Count, object Type)
        {
            Worksheet ws = new Worksheet(this, m_Book.Application);
            int iPos = (Before is Worksheet) ? List.IndexOf((Worksheet)Before) : List.Count;
            List.Insert(iPos < 0 ? List.Count : iPos, ws);
            ws.Name = "Sheet" + List.Count;
            return ws;
        }
        internal void Remove(Worksheet ws) { List.Remove(ws); }
    }

    public class PageSetup
    {
        internal PageSetup(Application app) { Application = app; }
        public Application Application { get; }
    }

    public class Worksheet
    {
        private readonly Sheets m_Sheets;
        internal readonly SortedDictionary<long, object> Values = new SortedDictionary<long, object>();
        internal Worksheet(Sheets sheets, Application app)
        {
            m_Sheets = sheets;
            Application = app;
            PageSetup = new PageSetup(app);
            Cells = new Range(this, 1, 1, int.MaxValue, int.MaxValue);
        }
        public string Name { get; set; }
        public Application Application { get; }
        public PageSetup PageSetup { get; }
        public Range Cells { get; }
        public void Delete() { m_Sheets.Remove(this); }

        public Range get_Range(object Cell1, object Cell2 = null)
        {
            int r1, c1, r2, c2;
            string[] parts = Cell1.ToString().Split(':');
            parseA1(parts[0], out r1, out c1);
            string strEnd = (Cell2 != null && !(Cell2 is System.Reflection.Missing)) ? Cell2.ToString() : parts[parts.Length - 1];
            parseA1(strEnd, out r2, out c2);
            return new Range(this, r1, c1, r2, c2);
        }

        private static void parseA1(string a1, out int row, out int col)
        {
            col = 0;
            int i = 0;
            a1 = a1.Replace("$", "").ToUpperInvariant();
            while (i < a1.Length && char.IsLetter(a1[i]))
            {
                col = col * 26 + (a1[i] - 'A' + 1);
                i++;
            }
            row = int.Parse(a1.Substring(i));
        }

        internal void WriteTo(StringBuilder sb)
        {
            int iLastRow = -1;
            int iLastCol = 1;
            foreach (KeyValuePair<long, object> cell in Values)
            {
                int row = (int)(cell.Key >> 32);
                int col = (int)(cell.Key & 0xFFFFFFFF);
                if (row != iLastRow)
                {
                    if (iLastRow >= 0) sb.AppendLine();
                    iLastRow = row;
                    iLastCol = 1;
                }
                for (; iLastCol < col; iLastCol++) sb.Append('\t');
                sb.Append(Convert.ToString(cell.Value));
                iLastCol = col;
            }
            sb.AppendLine();
        }
    }

    public class Borders
    {
        public object LineStyle { get; set; }
        public object Weight { get; set; }
    }

    public class Font
    {
        public object Bold { get; set; }
    }

    public class Interior
    {
        public object Color { get; set; }
    }

    public class Range
    {
        private readonly Worksheet m_Sheet;
        private readonly int m_Row1, m_Col1, m_Row2, m_Col2;
        internal Range(Worksheet sheet, int row1, int col1, int row2, int col2)
        {
            m_Sheet = sheet; m_Row1 = row1; m_Col1 = col1; m_Row2 = row2; m_Col2 = col2;
        }
        public Range Cells => this;
        public Borders Borders { get; } = new Borders();
        public Font Font { get; } = new Font();
        public Interior Interior { get; } = new Interior();
        public object HorizontalAlignment { get; set; }
        public Range EntireRow => new Range(m_Sheet, m_Row1, 1, m_Row2, int.MaxValue);
        public Range EntireColumn => new Range(m_Sheet, 1, m_Col1, int.MaxValue, m_Col2);
        public object AutoFit() { return true; }

        /// <summary>cell relative to the range (1-based); setting it sets the cell's value</summary>
        public dynamic this[object RowIndex, object ColumnIndex]
        {
            get { return new Range(m_Sheet, m_Row1 + Convert.ToInt32(RowIndex) - 1, m_Col1 + Convert.ToInt32(ColumnIndex) - 1,
                                   m_Row1 + Convert.ToInt32(RowIndex) - 1, m_Col1 + Convert.ToInt32(ColumnIndex) - 1); }
            set
            {
                Range cell = (Range)this[RowIndex, ColumnIndex];
                cell.Value2 = (value is Range) ? ((Range)value).Value2 : value;
            }
        }

        public object Value2
        {
            get { object v; return m_Sheet.Values.TryGetValue(key(m_Row1, m_Col1), out v) ? v : null; }
            set { m_Sheet.Values[key(m_Row1, m_Col1)] = value; }
        }

        public string get_Address(object RowAbsolute, object ColumnAbsolute, XlReferenceStyle ReferenceStyle, object External, object RelativeTo)
        {
            string a = colName(m_Col1) + m_Row1;
            if (m_Row2 != m_Row1 || m_Col2 != m_Col1)
            {
                a += ":" + colName(m_Col2) + m_Row2;
            }
            return a;
        }

        private static long key(int row, int col) { return ((long)row << 32) | (uint)col; }

        private static string colName(int col)
        {
            string s = "";
            while (col > 0)
            {
                int m = (col - 1) % 26;
                s = (char)('A' + m) + s;
                col = (col - 1) / 26;
            }
            return s;
        }
    }
}
