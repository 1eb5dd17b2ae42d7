// Stand-in for Syncfusion XlsIO (outside code, paid licence, not served): the engine, workbooks,
// worksheets and ranges the callers use, written over NPOI's HSSF workbook (Excel 97-2003 .xls).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.HSSF.Util;
using NPOI.SS.UserModel;

namespace Syncfusion.XlsIO
{
    public enum ExcelVersion { Excel97to2003 }
    public enum ExcelSheetProtection { All }
    public enum ExcelGroupBy { ByRows, ByColumns }

    public class ExcelEngine : IDisposable
    {
        public ExcelEngine() { Excel = new Application(); }
        public IApplication Excel { get; private set; }
        public void Dispose() { }
    }

    public interface IApplication
    {
        IWorkbooks Workbooks { get; }
        IWorkbook ActiveWorkbook { get; }
    }

    public interface IWorkbooks
    {
        IWorkbook Create(int sheetsQuantity);
        IWorkbook Open(string fileName);
    }

    public interface IWorkbook
    {
        ExcelVersion Version { get; set; }
        IWorksheets Worksheets { get; }
        IApplication Application { get; }
        void SaveAs(string fileName);
        void Close();
    }

    public interface IWorksheets : IEnumerable
    {
        int Count { get; }
        IWorksheet this[int index] { get; }
        IWorksheet Create(string name);
    }

    public interface IPageSetup { bool IsSummaryRowBelow { get; set; } }

    public interface IWorksheet
    {
        string Name { get; set; }
        IRange Range { get; }
        IRange this[int row, int column] { get; }
        IRange[] Rows { get; }
        IRange[] Columns { get; }
        IPageSetup PageSetup { get; }
        void Protect(string password, ExcelSheetProtection options);
        void AutofitColumn(int column);
        void AutofitRow(int row);
        string GetText(int row, int column);
    }

    public interface IFont { bool Bold { get; set; } }

    public interface IStyle
    {
        bool Locked { get; set; }
        bool WrapText { get; set; }
        Color Color { get; set; }
        IFont Font { get; }
    }

    public interface IRange : IEnumerable
    {
        IRange this[int row, int column] { get; }
        IRange this[int row, int column, int lastRow, int lastColumn] { get; }
        string Text { get; set; }
        double Number { get; set; }
        bool HasNumber { get; }
        bool HasString { get; }
        string NumberFormat { get; set; }
        IStyle CellStyle { get; }
        int Row { get; }
        int Column { get; }
        int LastRow { get; }
        int LastColumn { get; }
        IRange[] Rows { get; }
        IRange[] Cells { get; }
        void Group(ExcelGroupBy groupBy);
    }

    internal class Application : IApplication, IWorkbooks
    {
        public IWorkbooks Workbooks { get { return this; } }
        public IWorkbook ActiveWorkbook { get; private set; }

        public IWorkbook Create(int sheetsQuantity)
        {
            Workbook book = new Workbook(this, new HSSFWorkbook());
            for (int i = 1; i <= sheetsQuantity; i++)
            {
                book.Book.CreateSheet("Sheet" + i);
            }
            ActiveWorkbook = book;
            return book;
        }

        public IWorkbook Open(string fileName)
        {
            using (FileStream stream = File.OpenRead(fileName))
            {
                ActiveWorkbook = new Workbook(this, new HSSFWorkbook(stream));
            }
            return ActiveWorkbook;
        }
    }

    internal class Workbook : IWorkbook, IWorksheets
    {
        private readonly Dictionary<string, ICellStyle> styles = new Dictionary<string, ICellStyle>();
        private readonly Dictionary<int, Worksheet> sheets = new Dictionary<int, Worksheet>();

        public Workbook(IApplication application, HSSFWorkbook book)
        {
            Application = application;
            Book = book;
        }

        public HSSFWorkbook Book { get; private set; }
        public IApplication Application { get; private set; }
        public ExcelVersion Version { get; set; }
        public IWorksheets Worksheets { get { return this; } }
        public int Count { get { return Book.NumberOfSheets; } }

        public IWorksheet this[int index]
        {
            get
            {
                Worksheet sheet;
                if (!sheets.TryGetValue(index, out sheet))
                {
                    sheet = new Worksheet(this, Book.GetSheetAt(index));
                    sheets[index] = sheet;
                }
                return sheet;
            }
        }

        public IWorksheet Create(string name)
        {
            Book.CreateSheet(name);
            return this[Book.NumberOfSheets - 1];
        }

        public IEnumerator GetEnumerator()
        {
            for (int i = 0; i < Count; i++)
            {
                yield return this[i];
            }
        }

        public void SaveAs(string fileName)
        {
            using (FileStream stream = File.Create(fileName))
            {
                Book.Write(stream);
            }
        }

        public void Close() { Book.Close(); }

        // HSSF allows about 4000 cell styles per file, so equal styles are shared.
        internal ICellStyle GetStyle(CellLook look)
        {
            string key = look.ToString();
            ICellStyle style;
            if (!styles.TryGetValue(key, out style))
            {
                style = Book.CreateCellStyle();
                style.IsLocked = look.Locked;
                style.WrapText = look.Wrap;
                if (look.TextFormat)
                {
                    style.DataFormat = Book.CreateDataFormat().GetFormat("@");
                }
                if (look.Color.HasValue)
                {
                    HSSFPalette palette = Book.GetCustomPalette();
                    Color c = look.Color.Value;
                    HSSFColor colour = palette.FindColor(c.R, c.G, c.B) ?? palette.FindSimilarColor(c.R, c.G, c.B);
                    style.FillForegroundColor = colour.Indexed;
                    style.FillPattern = FillPattern.SolidForeground;
                }
                if (look.Bold)
                {
                    NPOI.SS.UserModel.IFont font = Book.CreateFont();
                    font.IsBold = true;
                    style.SetFont(font);
                }
                styles[key] = style;
            }
            return style;
        }
    }

    internal struct CellLook
    {
        public bool Locked;
        public bool Wrap;
        public bool Bold;
        public bool TextFormat;
        public Color? Color;
        public override string ToString()
        {
            return string.Format("{0}{1}{2}{3}{4}", Locked, Wrap, Bold, TextFormat, Color.HasValue ? Color.Value.ToArgb().ToString() : "-");
        }
    }

    internal class Worksheet : IWorksheet, IPageSetup
    {
        private readonly Workbook book;

        public Worksheet(Workbook book, ISheet sheet)
        {
            this.book = book;
            Sheet = sheet;
        }

        internal ISheet Sheet { get; private set; }
        internal Workbook Book { get { return book; } }

        public string Name
        {
            get { return Sheet.SheetName; }
            set { book.Book.SetSheetName(book.Book.GetSheetIndex(Sheet), value); }
        }

        // The used range: rows and columns from 1 up to the last one holding a cell.
        public IRange Range { get { return new Range(this, 1, 1, Math.Max(LastRow, 1), Math.Max(LastColumn, 1), true); } }
        public IRange this[int row, int column] { get { return new Range(this, row, column, row, column, false); } }
        public IRange[] Rows { get { return Range.Rows; } }

        public IRange[] Columns
        {
            get
            {
                IRange[] columns = new IRange[LastColumn];
                for (int c = 1; c <= columns.Length; c++)
                {
                    columns[c - 1] = new Range(this, 1, c, Math.Max(LastRow, 1), c, false);
                }
                return columns;
            }
        }

        public IPageSetup PageSetup { get { return this; } }
        public bool IsSummaryRowBelow { get { return Sheet.RowSumsBelow; } set { Sheet.RowSumsBelow = value; } }

        internal int LastRow
        {
            get { return Sheet.PhysicalNumberOfRows == 0 ? 0 : Sheet.LastRowNum + 1; }
        }

        internal int LastColumn
        {
            get
            {
                int last = 0;
                for (int r = Sheet.FirstRowNum; r <= Sheet.LastRowNum; r++)
                {
                    IRow row = Sheet.GetRow(r);
                    if (row != null && row.LastCellNum > last)
                    {
                        last = row.LastCellNum;
                    }
                }
                return last;
            }
        }

        public void Protect(string password, ExcelSheetProtection options) { Sheet.ProtectSheet(password); }

        public void AutofitColumn(int column) { Sheet.AutoSizeColumn(column - 1); }

        public void AutofitRow(int row)
        {
            IRow r = Sheet.GetRow(row - 1);
            if (r != null)
            {
                r.Height = -1;
            }
        }

        public string GetText(int row, int column) { return this[row, column].Text; }

        internal ICell GetCell(int row, int column, bool create)
        {
            IRow r = Sheet.GetRow(row - 1);
            if (r == null)
            {
                if (!create) { return null; }
                r = Sheet.CreateRow(row - 1);
            }
            ICell cell = r.GetCell(column - 1);
            if (cell == null && create)
            {
                cell = r.CreateCell(column - 1);
            }
            return cell;
        }
    }

    internal class Range : IRange, IStyle, IFont
    {
        private readonly Worksheet sheet;
        private readonly bool used;

        public Range(Worksheet sheet, int row, int column, int lastRow, int lastColumn, bool used)
        {
            this.sheet = sheet;
            this.used = used;
            Row = row;
            Column = column;
            lastRowIndex = lastRow;
            LastColumn = lastColumn;
        }

        private readonly int lastRowIndex;
        public int Row { get; private set; }
        public int Column { get; private set; }
        public int LastColumn { get; private set; }
        // The used range of an empty sheet has no last row.
        public int LastRow { get { return used ? sheet.LastRow : lastRowIndex; } }

        public IRange this[int row, int column] { get { return sheet[row, column]; } }
        public IRange this[int row, int column, int lastRow, int lastColumn] { get { return new Range(sheet, row, column, lastRow, lastColumn, false); } }

        private ICell Cell { get { return sheet.GetCell(Row, Column, false); } }

        public string Text
        {
            get
            {
                ICell cell = Cell;
                if (cell == null) { return null; }
                switch (cell.CellType)
                {
                    case CellType.String: return cell.StringCellValue;
                    case CellType.Numeric: return cell.NumericCellValue.ToString(CultureInfo.InvariantCulture);
                    case CellType.Boolean: return cell.BooleanCellValue.ToString();
                    default: return null;
                }
            }
            set { ForEachCell(c => c.SetCellValue(value)); }
        }

        public double Number
        {
            get
            {
                ICell cell = Cell;
                return (cell != null && cell.CellType == CellType.Numeric) ? cell.NumericCellValue : double.MinValue;
            }
            set { ForEachCell(c => c.SetCellValue(value)); }
        }

        public bool HasNumber { get { ICell cell = Cell; return cell != null && cell.CellType == CellType.Numeric; } }
        public bool HasString { get { ICell cell = Cell; return cell != null && cell.CellType == CellType.String && cell.StringCellValue.Length > 0; } }

        public string NumberFormat
        {
            get { ICell cell = Cell; return cell == null ? "General" : cell.CellStyle.GetDataFormatString(); }
            set { ChangeLook(l => l.TextFormat = string.Equals(value, "text", StringComparison.OrdinalIgnoreCase) || value == "@"); }
        }

        public IStyle CellStyle { get { return this; } }
        public IFont Font { get { return this; } }

        public bool Locked
        {
            get { ICell cell = Cell; return cell == null || cell.CellStyle.IsLocked; }
            set { ChangeLook(l => l.Locked = value); }
        }

        public bool WrapText
        {
            get { ICell cell = Cell; return cell != null && cell.CellStyle.WrapText; }
            set { ChangeLook(l => l.Wrap = value); }
        }

        public Color Color
        {
            get { return Looks(Cell).Color ?? Color.Empty; }
            set { ChangeLook(l => l.Color = value); }
        }

        public bool Bold
        {
            get { return Looks(Cell).Bold; }
            set { ChangeLook(l => l.Bold = value); }
        }

        public IRange[] Rows
        {
            get
            {
                int last = LastRow;
                IRange[] rows = new IRange[Math.Max(last - Row + 1, 0)];
                for (int r = Row; r <= last; r++)
                {
                    rows[r - Row] = new Range(sheet, r, Column, r, LastColumn, false);
                }
                return rows;
            }
        }

        public IRange[] Cells
        {
            get
            {
                List<IRange> cells = new List<IRange>();
                for (int r = Row; r <= LastRow; r++)
                {
                    for (int c = Column; c <= LastColumn; c++)
                    {
                        cells.Add(sheet[r, c]);
                    }
                }
                return cells.ToArray();
            }
        }

        public IEnumerator GetEnumerator() { return Cells.GetEnumerator(); }

        public void Group(ExcelGroupBy groupBy)
        {
            if (groupBy == ExcelGroupBy.ByRows)
            {
                sheet.Sheet.GroupRow(Row - 1, LastRow - 1);
            }
            else
            {
                sheet.Sheet.GroupColumn(Column - 1, LastColumn - 1);
            }
        }

        private void ForEachCell(Action<ICell> action)
        {
            for (int r = Row; r <= LastRow; r++)
            {
                for (int c = Column; c <= LastColumn; c++)
                {
                    action(sheet.GetCell(r, c, true));
                }
            }
        }

        private CellLook Looks(ICell cell)
        {
            CellLook look = new CellLook { Locked = true };
            if (cell != null && cell.CellStyle.Index != 0)
            {
                ICellStyle style = cell.CellStyle;
                look.Locked = style.IsLocked;
                look.Wrap = style.WrapText;
                look.TextFormat = style.GetDataFormatString() == "@";
                look.Bold = style.GetFont(sheet.Book.Book).IsBold;
                if (style.FillPattern == FillPattern.SolidForeground)
                {
                    byte[] rgb = sheet.Book.Book.GetCustomPalette().GetColor(style.FillForegroundColor).RGB;
                    look.Color = Color.FromArgb(rgb[0], rgb[1], rgb[2]);
                }
            }
            return look;
        }


        private void ChangeLook(Action<CellLookBox> change)
        {
            ForEachCell(c =>
            {
                CellLookBox box = new CellLookBox { Look = Looks(c) };
                change(box);
                c.CellStyle = sheet.Book.GetStyle(box.Look);
            });
        }
    }

    internal class CellLookBox
    {
        public CellLook Look;
        public bool Locked { set { Look.Locked = value; } }
        public bool Wrap { set { Look.Wrap = value; } }
        public bool Bold { set { Look.Bold = value; } }
        public bool TextFormat { set { Look.TextFormat = value; } }
        public Color? Color { set { Look.Color = value; } }
    }
}
