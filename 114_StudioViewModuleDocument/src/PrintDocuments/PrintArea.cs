using System.Drawing;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// One band of a printed page (header, body or footer): its bounds on the page and the number
    /// of text rows it holds.
    /// </summary>
    public class PrintArea
    {
        public Rectangle Bounds { get; set; }

        public int Rows { get; set; }

        public PrintArea(int rows)
        {
            Rows = rows;
        }
    }
}
