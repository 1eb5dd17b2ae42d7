/*
 * A DataGrid subtype that adds no behaviour of its own.
 */
using System.Windows.Controls;

namespace Lorvenia.UI.UserControls
{
    public class SettingsGrid : DataGrid
    {
        public SettingsGrid() { }
    }
}
