using System.Drawing;
using System.Windows.Forms;

namespace Melrovex.Controls
{
    /// <summary>
    /// A read-only grid used as a list: AddItem builds a row (not yet shown) from its cell values,
    /// Items and SelectedItems are the grid's rows, and BeginUpdate/EndUpdate hold the layout while
    /// rows are replaced.
    /// </summary>
    public class DGVListControl : DataGridView
    {
        /// <summary>
        /// Fonts per column for new rows; a null array or entry keeps the grid's font.
        /// </summary>
        public Font[] CellFonts { get; set; }

        public DataGridViewRowCollection Items
        {
            get { return Rows; }
        }

        public DataGridViewSelectedRowCollection SelectedItems
        {
            get { return SelectedRows; }
        }

        public DataGridViewRow AddItem(object[] values, object tag)
        {
            DataGridViewRow row = new DataGridViewRow();
            row.CreateCells(this, values);
            row.Tag = tag;
            if (CellFonts != null)
            {
                for (int i = 0; i < CellFonts.Length && i < row.Cells.Count; i++)
                {
                    if (CellFonts[i] != null)
                        row.Cells[i].Style.Font = CellFonts[i];
                }
            }
            return row;
        }

        public void BeginUpdate()
        {
            SuspendLayout();
        }

        public void EndUpdate()
        {
            ResumeLayout();
        }
    }
}
