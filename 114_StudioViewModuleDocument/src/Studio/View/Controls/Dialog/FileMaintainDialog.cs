using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Controls.Dialog
{
    /// <summary>
    /// Asks the name and description of a file to be saved in a folder of the system tree. OK is
    /// refused while the name is empty or holds characters a file name cannot.
    /// </summary>
    public class FileMaintainDialog : DialogBase
    {
        private readonly TextBox mNameTextBox = new TextBox();
        private readonly TextBox mDescriptionTextBox = new TextBox { Multiline = true, Height = 60 };

        public FileMaintainDialog(string caption, string title, string folderPath, bool deviceStatus)
        {
            Text = caption;
            ClientSize = new System.Drawing.Size(400, 200);
            AddRows(null, new Label { AutoSize = true, Text = title },
                LanguageResources.GetString("Folder"), new Label { AutoSize = true, Text = folderPath },
                LanguageResources.GetString("Name"), mNameTextBox,
                LanguageResources.GetString("Description"), mDescriptionTextBox);
        }

        public string ElementName
        {
            get { return mNameTextBox.Text.Trim(); }
            set { mNameTextBox.Text = value; }
        }

        public string ElementDescription
        {
            get { return mDescriptionTextBox.Text; }
            set { mDescriptionTextBox.Text = value; }
        }

        protected override void OnOk()
        {
            if (ElementName.Length == 0 || ElementName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
            {
                ShowError(LanguageResources.GetString("InvalidFileName"));
                return;
            }
            base.OnOk();
        }
    }
}
