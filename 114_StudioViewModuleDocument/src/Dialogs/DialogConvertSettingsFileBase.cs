using System;
using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Library;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Converts a settings file to other data models: lists the models the protocol's presenter
    /// offers, and on OK converts the file to each checked model into the chosen folder, under the
    /// name the presenter gives it, optionally with the user notes.
    /// </summary>
    public class DialogConvertSettingsFileBase : DialogBase, IDialogConvertSettingsFile
    {
        private readonly CheckedListBox mModelsList = new CheckedListBox { CheckOnClick = true };
        private readonly TextBox mFolderTextBox = new TextBox();
        private readonly CheckBox mUserNotesCheck = new CheckBox { AutoSize = true };

        public DialogConvertSettingsFileBase(IFileProxy proxy)
        {
            Text = LanguageResources.GetString("ConvertSettingsFile");
            ClientSize = new System.Drawing.Size(420, 320);
            mFolderTextBox.Text = proxy == null ? string.Empty : Path.GetDirectoryName(proxy.Path);
            mUserNotesCheck.Text = LanguageResources.GetString("AddUserNotes");
            AddRows(null, mModelsList, LanguageResources.GetString("Folder"), mFolderTextBox, null, mUserNotesCheck);
        }

        protected DialogConvertSettingsFilePresenterBase Presenter { get; set; }

        public void ChangeLanguage(IResourceManager rm)
        {
            OnChangeLanguage(rm);
        }

        protected virtual string FormatListItem(DataModelStruct dms)
        {
            return string.Format("{0} {1} {2}", dms.model, dms.dataModel, dms.lang);
        }

        protected virtual bool IsConversionWithUserNotesSupported()
        {
            return true;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            mUserNotesCheck.Visible = IsConversionWithUserNotesSupported();
            mModelsList.Items.Clear();
            if (Presenter != null)
            {
                foreach (DataModelStruct dms in Presenter.DataModelsList)
                    mModelsList.Items.Add(FormatListItem(dms));
            }
        }

        protected override void OnOk()
        {
            if (Presenter == null || mModelsList.CheckedIndices.Count == 0 || !Directory.Exists(mFolderTextBox.Text))
            {
                ShowError(LanguageResources.GetString("SelectADataModelAndAFolder"));
                return;
            }

            bool addUserNotes = mUserNotesCheck.Visible && mUserNotesCheck.Checked;
            foreach (int index in mModelsList.CheckedIndices)
            {
                DataModelStruct dms = Presenter.DataModelsList[index];
                Presenter.Convert(dms, Path.Combine(mFolderTextBox.Text, Presenter.GenerateFileName(dms)), addUserNotes);
            }
            base.OnOk();
        }
    }
}
