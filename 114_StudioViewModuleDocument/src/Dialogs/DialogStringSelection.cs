using System.Collections.Generic;
using System.Windows.Forms;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Picks one string from a list (a language, a data model): caption, a title line, a label over
    /// the list and its column header. Language is the chosen string.
    /// </summary>
    public class DialogStringSelection : DialogBase
    {
        private readonly ListView mListView = new ListView { View = System.Windows.Forms.View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false, HeaderStyle = ColumnHeaderStyle.Nonclickable };

        public DialogStringSelection(IEnumerable<string> items, string caption, string title, string label, string columnHeader)
        {
            Text = caption;
            ClientSize = new System.Drawing.Size(360, 300);
            mListView.Columns.Add(columnHeader, 320);
            foreach (string item in items)
                mListView.Items.Add(item);
            if (mListView.Items.Count > 0)
                mListView.Items[0].Selected = true;
            mListView.DoubleClick += (sender, e) => OnOk();
            AddRows(null, new Label { AutoSize = true, Text = title }, null, new Label { AutoSize = true, Text = label }, null, mListView);
        }

        public string Language
        {
            get { return mListView.SelectedItems.Count > 0 ? mListView.SelectedItems[0].Text : string.Empty; }
        }

        protected override void OnOk()
        {
            if (mListView.SelectedItems.Count == 0)
                return;
            base.OnOk();
        }
    }
}
