using System.Windows.Forms;

namespace Studio.View.Controls
{
    /// <summary>
    /// The list view of the Studio dialogs and panels: a double-buffered ListView, so lists that
    /// are refilled while shown do not flicker.
    /// </summary>
    public class CCListView : ListView
    {
        public CCListView()
        {
            DoubleBuffered = true;
        }
    }
}
