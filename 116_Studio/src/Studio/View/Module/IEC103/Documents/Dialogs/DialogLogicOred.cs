using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using IEC103DotNetDriver.File.Iec103;

namespace Studio.View.Module.IEC103.Documents.Dialogs
{
    /// <summary>
    /// Logic picker whose chosen items are ORed: Configure (or a double click) moves the selected
    /// possible items into the selection list, up to the maximum count; Remove takes the selected
    /// one out again.
    /// </summary>
    public class DialogLogicOred : DialogLogicBase
    {
        protected ListBox mListBoxSelection;
        private readonly int mMaxNrOfSelections;

        public event EventHandler OnSelectionListElementAdded;
        public event EventHandler OnSelectionListElementRemoved;

        public DialogLogicOred()
            : base()
        {
            InitializeSelectionList();
        }

        [CLSCompliant(false)]
        public DialogLogicOred(String header, LogicItemList listPossibleConfigurations, int maxNrOfSelections)
            : base(header, listPossibleConfigurations)
        {
            mMaxNrOfSelections = maxNrOfSelections;
            InitializeSelectionList();
        }

        /// <summary>
        /// The indexes of the chosen items, in the selection order.
        /// </summary>
        public List<int> SelectedIndexes
        {
            get { return mListBoxSelection.Items.Cast<LogicItem>().Select(x => x.Idx).ToList(); }
            set
            {
                mListBoxSelection.Items.Clear();
                if (value != null && Items != null)
                {
                    foreach (int idx in value)
                    {
                        LogicItem item = Items.FirstOrDefault(x => x.Idx == idx);
                        if (item != null)
                        {
                            mListBoxSelection.Items.Add(item);
                        }
                    }
                }
                SelectionChanged();
            }
        }

        [CLSCompliant(false)]
        public void SetSelectedLogicItemsList(LogicItemList list)
        {
            mListBoxSelection.Items.Clear();
            if (list != null)
            {
                foreach (LogicItem item in list)
                {
                    mListBoxSelection.Items.Add(item);
                }
            }
            SelectionChanged();
        }

        [CLSCompliant(false)]
        public LogicItemList GetSelectedLogicItemsList()
        {
            LogicItemList list = new LogicItemList();
            list.AddRange(mListBoxSelection.Items.Cast<LogicItem>());
            return list;
        }

        /// <summary>
        /// Hook for dialogs whose items carry operators; called after every change of the selection.
        /// </summary>
        protected virtual void UpdateOperators()
        {
        }

        /// <summary>
        /// Redraws the selection list, for items whose text changed in place.
        /// </summary>
        protected void RefreshSelectionList()
        {
            for (int i = 0; i < mListBoxSelection.Items.Count; i++)
            {
                mListBoxSelection.Items[i] = mListBoxSelection.Items[i];
            }
        }

        protected override void mButtonConfigure_Click(object sender, EventArgs e)
        {
            bool added = false;
            foreach (DataGridViewRow row in mListBoxPossibleConfig.SelectedRows)
            {
                LogicItem item = row.Tag as LogicItem;
                if (item == null || mListBoxSelection.Items.Contains(item))
                {
                    continue;
                }
                if (mMaxNrOfSelections > 0 && mListBoxSelection.Items.Count >= mMaxNrOfSelections)
                {
                    break;
                }
                mListBoxSelection.Items.Add(item);
                added = true;
            }
            if (added)
            {
                mListBoxSelection.SelectedIndex = mListBoxSelection.Items.Count - 1;
                SelectionChanged();
                OnSelectionListElementAdded?.Invoke(this, EventArgs.Empty);
            }
        }

        protected override void mButtonRemove_Click(object sender, EventArgs e)
        {
            int index = mListBoxSelection.SelectedIndex;
            if (index < 0)
            {
                return;
            }
            mListBoxSelection.Items.RemoveAt(index);
            if (mListBoxSelection.Items.Count > 0)
            {
                mListBoxSelection.SelectedIndex = Math.Min(index, mListBoxSelection.Items.Count - 1);
            }
            SelectionChanged();
            OnSelectionListElementRemoved?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnListCellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            mButtonConfigure_Click(sender, e);
        }

        private void SelectionChanged()
        {
            UpdateOperators();
            mButtonRemove.Enabled = mListBoxSelection.Items.Count > 0;
            mButtonOK.Enabled = EmptyValueAllowed || mListBoxSelection.Items.Count > 0;
        }

        private void InitializeSelectionList()
        {
            mListBoxSelection = new ListBox();
            mListBoxSelection.Dock = DockStyle.Fill;
            mListBoxSelection.Name = "mListBoxSelection";
            mListBoxSelection.IntegralHeight = false;
            mListBoxSelection.DoubleClick += new EventHandler(mButtonRemove_Click);
            mTableLayoutPanel.SuspendLayout();
            mTableLayoutPanel.Controls.Add(mListBoxSelection, 5, 1);
            mTableLayoutPanel.SetRowSpan(mListBoxSelection, 5);
            mTableLayoutPanel.ResumeLayout(false);
            mButtonRemove.Enabled = false;
        }
    }
}
