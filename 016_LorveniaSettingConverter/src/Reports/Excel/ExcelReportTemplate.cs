/*
 * Measures how much room text takes, in widths of the font's "0" digit, to work out how many lines
 * a value needs in a column, and holds the formats, styles, columns and row height for a report. A
 * font and a small 96-DPI bitmap surface are kept for the object's lifetime, so Dispose must be
 * called to release them.
 */
using System;
using System.Drawing;

namespace Lorvenia.SettingConverter.Reports.Excel
{
    internal class ExcelReportTemplate : IDisposable
    {
        private bool disposedValue;
        private readonly Font font;
        private readonly Graphics graphics;
        private readonly Bitmap bitmap;
        private readonly double digitWidth;

        public double RowHeight { get; set; }

        public ExcelCellFormats Formats { get; } = new ExcelCellFormats();

        public ExcelCellStyles Styles { get; } = new ExcelCellStyles();

        public ExcelColumns Columns { get; } = new ExcelColumns();

        public ExcelReportTemplate(string fontName, string fontSize)
        {
            // The size is parsed with the current culture, and text that is not a number throws.
            font = new Font(fontName, float.Parse(fontSize), GraphicsUnit.Point);

            bitmap = new Bitmap(16,16);
            bitmap.SetResolution(96, 96);
            graphics = Graphics.FromImage(bitmap);
            // GenericTypographic keeps padding out of the measured digit width.
            digitWidth = graphics.MeasureString("0", font, int.MaxValue, StringFormat.GenericTypographic).Width;            
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    font.Dispose();
                    graphics.Dispose();
                    bitmap.Dispose();
                }
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }

        public void Reset()
        {
            // Formats are not cleared here.
            Styles.Clear();
            Columns.Clear();
            RowHeight = 15;
        }

        public int GetLineCount(uint columnIndex, string value)
        {
            // Example: a text width of 95 plus 5 is 100, divided by a digit width of 7 gives about
            // 14.28 digits, which is cut down to a multiple of 1/256. Against a column width of
            // 10, that is 1.43, rounded up to 2 lines.
            return (int)Math.Ceiling(Math.Truncate((graphics.MeasureString(value, font, int.MaxValue, StringFormat.GenericTypographic).Width + 5.0f) / digitWidth * 256.0) / 256.0 / Columns[columnIndex].Width);
        }
    }
}
