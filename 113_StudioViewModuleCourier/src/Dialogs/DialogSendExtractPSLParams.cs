using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade.Workers;

namespace Studio.View.Module.Courier.Dialogs
{
    /// <summary>
    /// Asks for the PSL transfer parameters: the setting group (1 to the number of groups the
    /// device reports) and the CRC type of the logic.
    /// </summary>
    public class DialogSendExtractPSLParams : Form
    {
        private Label mLabelGroup;
        private ComboBox mComboBoxGroup;
        private Label mLabelCRCType;
        private ComboBox mComboBoxCRCType;
        private Button mButtonOK;
        private Button mButtonCancel;

        public DialogSendExtractPSLParams(bool extract, int numberOfGroups)
        {
            InitializeComponent();

            for (int group = 1; group <= numberOfGroups; group++)
            {
                mComboBoxGroup.Items.Add(string.Format("{0} {1}", LanguageResources.GetString("Group"), group));
            }
            if (mComboBoxGroup.Items.Count > 0)
            {
                mComboBoxGroup.SelectedIndex = 0;
            }
            mButtonOK.Enabled = mComboBoxGroup.Items.Count > 0;

            foreach (ExtractPSLWorker.CRCTypes crcType in Enum.GetValues(typeof(ExtractPSLWorker.CRCTypes)))
            {
                mComboBoxCRCType.Items.Add(crcType);
            }
            mComboBoxCRCType.SelectedItem = ExtractPSLWorker.CRCTypes.NONE;

            Text = LanguageResources.GetString(extract ? "Extract" : "Send");
            mLabelGroup.Text = LanguageResources.GetString("Group");
            mLabelCRCType.Text = LanguageResources.GetString("CRCType");
            mButtonOK.Text = LanguageResources.GetString("OK");
            mButtonCancel.Text = LanguageResources.GetString("Cancel");
        }

        /// <summary>
        /// The chosen group number, starting at 1.
        /// </summary>
        public int Group
        {
            get { return mComboBoxGroup.SelectedIndex + 1; }
        }

        public int CRCType
        {
            get { return (int)(ExtractPSLWorker.CRCTypes)mComboBoxCRCType.SelectedItem; }
        }

        private void InitializeComponent()
        {
            mLabelGroup = new Label { Location = new Point(12, 15), AutoSize = true };
            mComboBoxGroup = new ComboBox { Name = "mComboBoxGroup", Location = new Point(100, 12), Width = 150, DropDownStyle = ComboBoxStyle.DropDownList };
            mLabelCRCType = new Label { Location = new Point(12, 45), AutoSize = true };
            mComboBoxCRCType = new ComboBox { Name = "mComboBoxCRCType", Location = new Point(100, 42), Width = 150, DropDownStyle = ComboBoxStyle.DropDownList };
            mButtonOK = new Button { Name = "mButtonOK", Location = new Point(94, 80), Size = new Size(75, 23), DialogResult = DialogResult.OK };
            mButtonCancel = new Button { Name = "mButtonCancel", Location = new Point(175, 80), Size = new Size(75, 23), DialogResult = DialogResult.Cancel };

            Controls.AddRange(new Control[] { mLabelGroup, mComboBoxGroup, mLabelCRCType, mComboBoxCRCType, mButtonOK, mButtonCancel });
            AcceptButton = mButtonOK;
            CancelButton = mButtonCancel;
            ClientSize = new Size(266, 116);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
        }
    }
}
