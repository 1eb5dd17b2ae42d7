using System.Collections.Generic;
using System.Windows.Forms;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Picks one version (an ICD template, a model version) from a list; Item is the choice.
    /// </summary>
    public class DialogSelectVersion : DialogBase
    {
        private readonly ListBox mListBox = new ListBox();

        public DialogSelectVersion(IEnumerable<string> versions, string caption, string title, string label, string columnHeader)
        {
            Text = caption;
            ClientSize = new System.Drawing.Size(360, 300);
            foreach (string version in versions)
                mListBox.Items.Add(version);
            if (mListBox.Items.Count > 0)
                mListBox.SelectedIndex = 0;
            mListBox.DoubleClick += (sender, e) => OnOk();
            AddRows(null, new Label { AutoSize = true, Text = title }, null, new Label { AutoSize = true, Text = label + " (" + columnHeader + ")" }, null, mListBox);
        }

        public string Item
        {
            get { return mListBox.SelectedItem as string ?? string.Empty; }
        }

        protected override void OnOk()
        {
            if (mListBox.SelectedIndex < 0)
                return;
            base.OnOk();
        }
    }
}
