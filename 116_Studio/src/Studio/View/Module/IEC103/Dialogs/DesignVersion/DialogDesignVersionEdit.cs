/*
 * Shows the given definition entries as a checkable list and records which ones the user changed
 * from their starting state. Items are sorted with the nested comparer, which orders numbers
 * inside the text by value. Each item keeps its index in the passed list as its Tag. Check changes
 * made after loading go into ChangedDefinitions, keyed by that index, which the caller applies
 * only after the dialog closes with OK.
 */
using System.Windows.Forms;
using System.Collections.Generic;
using Studio.Data.Model;
using System.Linq;
using Melrovex.Globalization;
using System;
namespace Studio.View.Module.IEC103.Dialogs.DesignVersion
{
    public partial class DialogDesignVersionEdit : Form
    {
        List<DVDefEntry> entries;
        /// <summary>
        /// Stays false while items are being added, so check events raised for entries that start
        /// checked are ignored.
        /// </summary>
        bool listLoaded;

        /// <summary>
        /// Gets the stored values of changed saved <see cref="DVDefEntry"/> by it's Id
        /// </summary>
        public Dictionary<int, bool> ChangedDefinitions { get; set; }

        /// <summary>
        /// Initialize a new instance of <see cref="DialogDesignVersionEdit"/>
        /// </summary>
        /// <param name="definitionEntries">List of <see cref="DVDefEntry"/></param>
        public DialogDesignVersionEdit(List<DVDefEntry> definitionEntries)
        {
            this.entries = definitionEntries;
            InitializeComponent();
        }

        /// <summary>
        /// Sets the translation strings as soon als dialog loads
        /// </summary>
        private void OnLoad(object sender, System.EventArgs e)
        {
            this.Text = LanguageResources.GetString("ManualEditingOfDesignVersion");
            this.mButtonOK.Text = LanguageResources.GetString("OK");
            this.mButtonCancel.Text = LanguageResources.GetString("Cancel");
            InitialzieList();
            // Created after the list is filled, because the check handler only touches the
            // dictionary once listLoaded is true.
            ChangedDefinitions = new Dictionary<int, bool>();
        }

        /// <summary>
        /// Initializes the list and divides by checked and unchecked .
        /// </summary>
        private void InitialzieList()
        {
            // Add and initialize column header
            this.definitionList.Columns.Add("definitionList");
            // Align with listview
            this.definitionList.Columns[0].Width = -2;
            // Remove header
            this.definitionList.HeaderStyle = ColumnHeaderStyle.None;
            List<ListViewItem> items = new List<ListViewItem>();
            for (int i = 0; i < entries.Count; i++)
            {
                // Tag holds the position in entries, so the recorded id still points at the right
                // entry after sorting.
                var item = new ListViewItem(entries[i].Text) { Checked = entries[i].Checked, Tag = i };
                items.Add(item);
            }

            try
            {
                // If sorting throws, the assignment is skipped and the items keep their original
                // order.
                items = items.OrderBy(x => x.Text, new DesignVersionComparer()).ToList();
            }
            catch (Exception)
            {

            }
            if (items.Count == 0) return;
            this.definitionList.Items.AddRange(items.ToArray());
            // An empty list leaves this false, so no check changes are recorded.
            listLoaded = true;
        }

        /// <summary>
        /// Closes this dialog with <see cref="DialogResult"/> OK
        /// </summary>
        private void OnOk(object sender, System.EventArgs e)
        {
            Close();
            // The caller reads ChangedDefinitions only when this result is OK.
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Closes this dialog with <see cref="DialogResult"/> Cancel
        /// </summary>
        private void OnCancel(object sender, System.EventArgs e)
        {
            Close();
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Stores modified definition entries
        /// </summary>
        private void OnDefinitionListItemChecked(object sender, ItemCheckedEventArgs e)
        {
            if (!listLoaded || e.Item == null || e.Item.Tag == null) { return; }
            int id = (int)e.Item.Tag;
            // Each check event flips the state, so a second event for the same id returns it to
            // its original value and the entry is dropped instead of stored.
            if (ChangedDefinitions.ContainsKey(id))
            {
                ChangedDefinitions.Remove(id);
            }else
            {
                ChangedDefinitions.Add(id, e.Item.Checked);
            }
        }

        /// <summary>
        /// Orders texts by the first run of digits as a number when the text before it matches; for
        /// example, "Slot 9" sorts before "Slot 10", while a plain string compare would put "Slot
        /// 10" first.
        /// </summary>
        internal class DesignVersionComparer : IComparer<string>
        {
            public int Compare(string a, string b)
            {
                if (a.Equals(b)) return 0;
                string[] x = ExtractNumeric(a);
                string[] y = ExtractNumeric(b);
                // The plain string comparison is used when the prefixes differ or the digit runs
                // are equal.
                if(!x[0].Equals(y[0]) || x[1].Equals(y[1]))  return a.CompareTo(b);
                int xi = int.Parse(x[1]);
                int yi = int.Parse(y[1]);
                if (xi > yi) return 1;
                if (xi < yi) return -1;
                return 0;
            }

            private string[] ExtractNumeric(string text)
            {
                int firstDigitIdx = GetFirstDigitIdx(text);
                // Text without digits becomes its whole text as prefix and an empty digit part.
                if (firstDigitIdx == -1) return new string[]{text, string.Empty};
                int idxNextNonDigit = GetIdxNextNonDigit(text, firstDigitIdx + 1);
                // A digit run that reaches the end of the text is measured to the text length. For
                // example, for "Slot 10", the digits start at index 5, the search finds no
                // non-digit, and the length is 7 - 5 = 2.
                int lenDigits = idxNextNonDigit == -1 ? (text.Length - firstDigitIdx) : (idxNextNonDigit - firstDigitIdx);
                string digits = text.Substring(firstDigitIdx, lenDigits);
                return new string[] {text.Substring(0, firstDigitIdx), digits};
            }

            private int GetFirstDigitIdx(string text)
            {
                for (int i = 0; i < text.Length; i++)
                {
                    if (char.IsDigit(text[i])) return i;
                }
                return -1;
            }

            private int GetIdxNextNonDigit(string text, int startIdx)
            {
                for (int i = startIdx; i < text.Length; i++)
                {
                    if (!char.IsDigit(text[i])) return i;
                }
                return -1;
            }
        }
    }
}
