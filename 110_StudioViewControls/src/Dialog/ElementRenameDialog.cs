using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Controls.Dialog
{
    /// <summary>
    /// Asks for a new name of an element whose name is already taken at its destination; OK is
    /// offered only for a name that is not empty, not too long and not already used there.
    /// </summary>
    public class ElementRenameDialog : Form
    {
        private readonly TextBox mNameTextBox = new TextBox();
        private readonly Button mOkButton = new Button();

        public ElementRenameDialog(string name, string fullName)
        {
            Label fullNameLabel = new Label { Location = new Point(12, 10), Size = new Size(360, 30), Text = fullName };
            Button cancelButton = new Button { DialogResult = DialogResult.Cancel, Location = new Point(297, 75), Text = LanguageResources.GetString("Cancel") };
            mNameTextBox.SetBounds(12, 45, 360, 20);
            mNameTextBox.Text = name;
            mNameTextBox.TextChanged += (sender, e) => UpdateOkButton();
            mOkButton.DialogResult = DialogResult.OK;
            mOkButton.Location = new Point(216, 75);
            mOkButton.Text = LanguageResources.GetString("OK");

            AcceptButton = mOkButton;
            CancelButton = cancelButton;
            ClientSize = new Size(384, 110);
            Controls.AddRange(new Control[] { fullNameLabel, mNameTextBox, mOkButton, cancelButton });
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = LanguageResources.GetString("Rename");
            AlreadyUsedNames = new List<string>();
            MaxNameLength = int.MaxValue;
        }

        public int MaxNameLength { get; set; }

        public List<string> AlreadyUsedNames { get; set; }

        public bool IgnoreCase { get; set; }

        public string ElementName
        {
            get { return mNameTextBox.Text.Trim(); }
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            UpdateOkButton();
        }

        private void UpdateOkButton()
        {
            StringComparison comparison = IgnoreCase ? StringComparison.InvariantCultureIgnoreCase : StringComparison.InvariantCulture;
            string name = ElementName;
            mOkButton.Enabled = name.Length > 0 && name.Length <= MaxNameLength
                && !AlreadyUsedNames.Any(used => string.Equals(used, name, comparison));
        }
    }
}
