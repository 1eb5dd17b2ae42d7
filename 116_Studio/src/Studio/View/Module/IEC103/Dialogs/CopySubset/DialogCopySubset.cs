using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.IEC103.Dialogs
{
    /// <summary>
    /// Picks the parameter subset to copy from and the one to copy to; both must differ.
    /// </summary>
    public class DialogCopySubset : DialogBase
    {
        private readonly ComboBox mComboBoxSource = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ComboBox mComboBoxTarget = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };

        public DialogCopySubset(int[] subsets)
        {
            Text = LanguageResources.GetString("CopySubset");
            foreach (int subset in subsets)
            {
                mComboBoxSource.Items.Add(subset);
                mComboBoxTarget.Items.Add(subset);
            }
            mComboBoxSource.SelectedIndex = 0;
            mComboBoxTarget.SelectedIndex = subsets.Length > 1 ? 1 : 0;
            AddRows(LanguageResources.GetString("Source"), mComboBoxSource,
                LanguageResources.GetString("Target"), mComboBoxTarget);
        }

        public int Source
        {
            get { return (int)mComboBoxSource.SelectedItem; }
        }

        public int Target
        {
            get { return (int)mComboBoxTarget.SelectedItem; }
        }

        protected override void OnOk()
        {
            if (Source == Target)
            {
                ShowError(LanguageResources.GetString("NothingToCopy"));
                return;
            }
            base.OnOk();
        }
    }
}
