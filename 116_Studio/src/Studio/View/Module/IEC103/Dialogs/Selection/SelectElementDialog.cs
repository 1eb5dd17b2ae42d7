using System.Windows.Forms;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.IEC103.Dialogs
{
    /// <summary>
    /// Lets the user pick one text from a list (for example one of the device's logs); the first
    /// entry is selected to begin with.
    /// </summary>
    public class SelectElementDialog : DialogBase
    {
        private readonly ListBox mListBox = new ListBox { IntegralHeight = false };

        public SelectElementDialog(string title)
        {
            Text = title;
            mListBox.DoubleClick += (sender, e) => OnOk();
            AddRows(null, mListBox);
        }

        public void AddElement(string element)
        {
            mListBox.Items.Add(element);
            if (mListBox.SelectedIndex < 0)
            {
                mListBox.SelectedIndex = 0;
            }
        }

        public int SelectedIndex
        {
            get { return mListBox.SelectedIndex; }
        }

        public string SelectedItem
        {
            get { return mListBox.SelectedItem as string; }
        }

        protected override void OnOk()
        {
            if (mListBox.SelectedIndex < 0)
            {
                return;
            }
            base.OnOk();
        }
    }
}
