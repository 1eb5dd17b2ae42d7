using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Draws text, images and rule lines on a row of a print area; x is the offset from the area's
    /// left edge, row the zero-based row index.
    /// </summary>
    public static class PrintTools
    {
        public static void DrawText(Graphics graph, PrintArea area, int x, int row, int rowHeight, string text, TextFormatFlags flags, Brush brush, Font font)
        {
            Rectangle rect = RowBounds(area, x, row, rowHeight);
            using (StringFormat format = new StringFormat(StringFormatFlags.NoWrap))
            {
                if ((flags & TextFormatFlags.Right) == TextFormatFlags.Right)
                    format.Alignment = StringAlignment.Far;
                else if ((flags & TextFormatFlags.HorizontalCenter) == TextFormatFlags.HorizontalCenter)
                    format.Alignment = StringAlignment.Center;
                format.LineAlignment = StringAlignment.Center;
                format.Trimming = StringTrimming.EllipsisCharacter;
                graph.DrawString(text, font, brush, rect, format);
            }
        }

        public static void DrwaImage(Graphics graph, PrintArea area, int x, int row, int rowHeight, Image image)
        {
            if (image == null)
                return;
            Rectangle rect = RowBounds(area, x, row, rowHeight);
            int size = System.Math.Min(rowHeight, image.Height);
            graph.DrawImage(image, new Rectangle(rect.Left, rect.Top + (rowHeight - size) / 2, size, size));
        }

        public static void DrawLine(Graphics graph, PrintArea area, int row, int rowHeight)
        {
            DrawLine(graph, area, row, rowHeight, Pens.Black, TextFormatFlags.Default);
        }

        /// <summary>
        /// A horizontal line across the area through the middle of the row, or at its top edge
        /// when flags is Default.
        /// </summary>
        public static void DrawLine(Graphics graph, PrintArea area, int row, int rowHeight, Pen pen, TextFormatFlags flags)
        {
            int y = area.Bounds.Top + row * rowHeight;
            if ((flags & TextFormatFlags.HorizontalCenter) == TextFormatFlags.HorizontalCenter)
                y += rowHeight / 2;
            graph.DrawLine(pen, area.Bounds.Left, y, area.Bounds.Right, y);
        }

        private static Rectangle RowBounds(PrintArea area, int x, int row, int rowHeight)
        {
            return new Rectangle(area.Bounds.Left + x, area.Bounds.Top + row * rowHeight, System.Math.Max(0, area.Bounds.Width - x), rowHeight);
        }
    }
}
