/*
 * Wraps a watermark text box, re-raising each of its text edits as this panel's own TextChanged
 * event so a host can then read the current filter through GetFilter.
 */
using System;

namespace FPN_Editor.Controls
{
        public partial class SearchPanel : System.Windows.Forms.UserControl
        {
            
            public SearchPanel()
            {
                InitializeComponent();
            }
            
            private void searchTextbox_TextChanged(object sender, EventArgs e)
            {
                OnTextChanged(e);
            }
            
            public string GetFilter()
            {
                if (searchTextbox.Text.Length > 0)
                {
                    return searchTextbox.Text;
                }
                
                // Empty text gives null, not an empty string, so callers can test for null to mean
                // no filter.
                return null;
            }
            
           
        }
    
}
