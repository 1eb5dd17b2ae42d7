using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Edits the user description (note) of a setting element: a multi-line text box with OK and
    /// Cancel. Value holds the text before and after the dialog.
    /// </summary>
    public class PanelDescription : Form
    {
        private readonly TextBox mTextBox = new TextBox();
        private readonly Button mOkButton = new Button();
        private readonly Button mCancelButton = new Button();

        public PanelDescription()
        {
            Text = LanguageResources.GetString("Description");
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(360, 200);

            mTextBox.Multiline = true;
            mTextBox.AcceptsReturn = true;
            mTextBox.ScrollBars = ScrollBars.Vertical;
            mTextBox.SetBounds(8, 8, 344, 150);
            mTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            mOkButton.Text = LanguageResources.GetString("OK");
            mOkButton.DialogResult = DialogResult.OK;
            mOkButton.SetBounds(196, 166, 75, 25);
            mOkButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;

            mCancelButton.Text = LanguageResources.GetString("Cancel");
            mCancelButton.DialogResult = DialogResult.Cancel;
            mCancelButton.SetBounds(277, 166, 75, 25);
            mCancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;

            Controls.AddRange(new Control[] { mTextBox, mOkButton, mCancelButton });
            AcceptButton = mOkButton;
            CancelButton = mCancelButton;
        }

        public string Value
        {
            get { return mTextBox.Text; }
            set { mTextBox.Text = value ?? string.Empty; }
        }
    }
}
