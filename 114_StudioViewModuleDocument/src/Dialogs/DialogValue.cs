using System.Collections;
using System.Text;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Edits a binary-flags setting: one check box per bit name, the value a string of '0' and '1'
    /// whose last character is bit 0. The mask hides bits ('0' in the mask, read the same way);
    /// without MultiCheck only one bit may be set.
    /// </summary>
    public class DialogValue : DialogBase
    {
        private readonly CheckedListBox mListBox = new CheckedListBox { CheckOnClick = true };
        private readonly int[] mBitOfItem;
        private bool mUpdating;

        protected DialogValue()
        {
            mBitOfItem = new int[0];
        }

        public DialogValue(string header, string currentValue, IList list, string bitsMask)
            : this(header, currentValue, list, bitsMask, false)
        {
        }

        public DialogValue(string header, string currentValue, IList list, string bitsMask, bool exclusive)
        {
            Text = header;
            CurrentValue = currentValue ?? string.Empty;
            Mask = bitsMask ?? string.Empty;
            MultiCheck = !exclusive;
            ClientSize = new System.Drawing.Size(360, 300);

            int count = list == null ? 0 : list.Count;
            mBitOfItem = new int[count];
            int items = 0;
            for (int bit = 0; bit < count && bit < CurrentValue.Length; bit++)
            {
                if (!IsBitValueVisible(bit))
                    continue;
                mBitOfItem[items++] = bit;
                mListBox.Items.Add(list[bit], CurrentValue[CurrentValue.Length - bit - 1] == '1');
            }
            mListBox.ItemCheck += OnItemCheck;
            AddRows(null, mListBox);
        }

        public bool MultiCheck { get; set; }

        protected string Mask { get; private set; }

        protected string CurrentValue { get; private set; }

        public string NewValue
        {
            get
            {
                StringBuilder value = new StringBuilder(CurrentValue);
                for (int item = 0; item < mListBox.Items.Count; item++)
                {
                    int bit = mBitOfItem[item];
                    value[CurrentValue.Length - bit - 1] = mListBox.GetItemChecked(item) ? '1' : '0';
                }
                return value.ToString();
            }
        }

        /// <summary>
        /// A bit is shown unless the mask, read from its end, has '0' there.
        /// </summary>
        protected virtual bool IsBitValueVisible(int bitIdx)
        {
            return bitIdx >= Mask.Length || Mask[Mask.Length - bitIdx - 1] != '0';
        }

        private void OnItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (mUpdating || MultiCheck || e.NewValue != CheckState.Checked)
                return;
            mUpdating = true;
            for (int item = 0; item < mListBox.Items.Count; item++)
            {
                if (item != e.Index)
                    mListBox.SetItemChecked(item, false);
            }
            mUpdating = false;
        }
    }
}
