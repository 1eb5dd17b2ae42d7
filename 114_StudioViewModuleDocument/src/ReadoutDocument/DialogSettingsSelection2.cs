using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Picks the settings to add to a readout document: the possible settings not yet selected,
    /// listed with their group (unless the document hides that column) and name. After OK the
    /// dialog enumerates the checked settings and Count tells how many there are.
    /// </summary>
    public class DialogSettingsSelection2 : DialogBase, IEnumerable
    {
        private readonly ListView mListView = new ListView { View = System.Windows.Forms.View.Details, CheckBoxes = true, FullRowSelect = true, Height = 300 };
        private readonly List<ISetting> mChecked = new List<ISetting>();

        public DialogSettingsSelection2(bool hideGroupColumn, IWin32Window owner)
        {
            Text = LanguageResources.GetString("Add");
            ClientSize = new System.Drawing.Size(480, 380);
            if (!hideGroupColumn)
                mListView.Columns.Add(LanguageResources.GetString("Group"), 180);
            mListView.Columns.Add(LanguageResources.GetString("Name"), 260);
            mListView.Tag = hideGroupColumn;
            AddRows(null, mListView);
        }

        public int Count
        {
            get { return mChecked.Count; }
        }

        public void SetupData(AReadoutSettingsCollection possible, AReadoutSettingsCollection selected)
        {
            bool hideGroupColumn = (bool)mListView.Tag;
            mListView.BeginUpdate();
            mListView.Items.Clear();
            foreach (ISetting setting in possible)
            {
                if (selected != null && selected.Contains(setting))
                    continue;
                ListViewItem item = hideGroupColumn ? new ListViewItem(setting.Name)
                    : new ListViewItem(new[] { setting.Parent != null ? setting.Parent.Name : string.Empty, setting.Name });
                item.Tag = setting;
                mListView.Items.Add(item);
            }
            mListView.EndUpdate();
        }

        protected override void OnOk()
        {
            mChecked.Clear();
            foreach (ListViewItem item in mListView.CheckedItems)
                mChecked.Add((ISetting)item.Tag);
            base.OnOk();
        }

        public IEnumerator GetEnumerator()
        {
            return mChecked.GetEnumerator();
        }
    }
}
