/*
 * An options page for the IEC-103 protocol. It loads the data-model language, the event-log date
 * format and the telegram recording options from Studio.Settings.Properties.Settings.Default into
 * its controls, and writes any user change back with Save(). After each save it clears
 * mIsDriverInitialized and calls InitializeDriver, so the IEC-103 driver manager is reinitialized.
 * The flag mStopPerform is shared by every change handler: it is set while code fills controls
 * from settings, so those programmatic changes are not saved back. The constructor must run
 * InitializeComponent before UpdateStrings, and it creates the presenter before any driver access.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Security.AccessControl;
using System.Text;
using System.Windows.Forms;

using Melrovex.Globalization;

using Studio.Data.Driver;
using IEC103DotNetDriver.Utils;
using Studio.Data.Model;
using Studio.Logger;
using Studio.View.Library;
using Studio.View.Panel.Options.Properties;
using Studio.Settings.Properties;

namespace Studio.View.Panel.Options.Pages
{
    /// <summary>
    /// Implementation of IEC-103 options page
    /// </summary>
    public partial class IEC103OptionsPage : AbstractOptionsPage, IView
    {
        /// <summary>
        /// While true, the control change handlers return at once, so values just loaded from
        /// settings are not saved again and do not trigger a driver reinitialization.
        /// </summary>
        private bool mStopPerform;
        /// <summary>
        /// The category path that GetOptionsCategory returns for placing this page in the options
        /// tree.
        /// </summary>
        private static readonly string[] OPTIONS_CATEGOTY = { "Protocols", "IEC103" };
        /// <summary>
        /// Lets InitializeDriver reinitialize at most once per request; every settings change
        /// clears it first so that the next call runs ReInitialize again.
        /// </summary>
        private bool mIsDriverInitialized;
        private ProtocolPagePresenter mPresenter;

        /// <summary>
        /// Filled once from the platform's list of characters that are invalid in file names; the
        /// filename KeyPress handler checks against it.
        /// </summary>
        private static readonly List<char> mInvalidChars = new List<char>(Path.GetInvalidFileNameChars());

        public IEC103OptionsPage(IOptionsPagesManager manager)
            : base(manager)
        {
            // Controls must exist before UpdateStrings fills the combo boxes and selects entries
            // in them.
            InitializeComponent();
            UpdateStrings();

            mPresenter = new ProtocolPagePresenter(this);
            // If the data facade finishes initializing later, the driver setup is tried again from
            // the handler.
            mPresenter.DataFacade.Initialized += OnDataFacadeInitialized;

            // This first attempt may return early without setting the flag when the protocol is
            // not yet supported; the Initialized event then retries.
            InitializeDriver();
        }

        /// <summary>
        /// Invoked when data facade is initialized by other module if needed
        /// </summary>
        private void OnDataFacadeInitialized(object sender, EventArgs e)
        {
            InitializeDriver();
        }

        /// <summary>
        /// Initialize IEC-103 driver
        /// using current settings
        /// </summary>
        private void InitializeDriver()
        {
            // The lock keeps the check and the set of the flag together when this is reached both
            // from the constructor and from the Initialized event.
            lock (this)
            {
                if (mIsDriverInitialized)
                {
                    return;
                }
                // Returning before the flag is set leaves the door open for a later retry.
                if (!mPresenter.DataFacade.IsDriverSupported(ProtocolTypeEnum.IEC103))
                {
                    return;
                }
                // The flag is set before the manager lookup, so a null manager still counts as
                // initialized until a settings change clears the flag.
                mIsDriverInitialized = true;

                IDriverManager mgr = mPresenter.DataFacade.Drivers.GetManager((int)ProtocolTypeEnum.IEC103);
                if (mgr == null)
                {
                    return;
                }
                // Callers save the settings before they get here, so the reinitialization comes
                // after the new values are stored.
                mgr.ReInitialize();
            }
        }

        /// <summary>
        /// Invoked when settings are saved
        /// </summary>
        private void OnSettingsSaving(object sender, CancelEventArgs e)
        {
            // The cancel flag in e is not examined; a save only refreshes the page.
            OnDataChanged(sender, e);
        }

        /// <summary>
        /// Invoked when data changed
        /// </summary>
        private void OnDataChanged(object sender, EventArgs e)
        {
            UpdatePage();
        }

        public override string[] GetOptionsCategory()
        {
            return OPTIONS_CATEGOTY;
        }

        public override void UpdatePage()
        {
            // UpdatePage may be called off the UI thread, so it re-enters itself on the control's
            // thread before touching any control.
            if (mCBDataModelLang.InvokeRequired)
            {
                mCBDataModelLang.Invoke(new MethodInvoker(UpdatePage));
                return;
            }

            // True means the reference language, which is always entry 0 in the combo box; false
            // means entry 1.
            bool refLang = Studio.Settings.Properties.Settings.Default.IEC103DataModelLanguage;

            // The guard stays on across all the programmatic selections below.
            mStopPerform = true;
            if (refLang)
            {
                mCBDataModelLang.SelectedIndex = 0;
            }
            else
            {
                mCBDataModelLang.SelectedIndex = 1;
            }

            UpdateTelegramControls();

            // The controls were just loaded from the same settings, so this usually finds no
            // difference; it saves and reinitializes only if a control reads back a value that
            // differs from the stored one.
            SaveTelegramSettings();

            mCBDateFormatInEventLogs.SelectedItem = Studio.Settings.Properties.Settings.Default.DateFormatInEventLogs;

            mStopPerform = false;
        }

        /// <summary>
        /// Invoked when data model language has changed
        /// </summary>
        private void OnDataModelLanguageChange(object sender, EventArgs e)
        {
            // Ignore selections made by code while the page is filled.
            if (mStopPerform)
            {
                return;
            }

            bool oldRefLang = Studio.Settings.Properties.Settings.Default.IEC103DataModelLanguage;
            bool refLang = (mCBDataModelLang.SelectedIndex == 0);

            // Picking the entry that is already stored does nothing, so there is no save and no
            // driver reinitialization.
            if (oldRefLang != refLang)
            {
                Studio.Settings.Properties.Settings.Default.IEC103DataModelLanguage = refLang;
                Studio.Settings.Properties.Settings.Default.Save();
                // Clearing the flag forces InitializeDriver to call ReInitialize with the new
                // language.
                mIsDriverInitialized = false;
                InitializeDriver();
            }
        }

        /// <summary>
        /// Update language 
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            // Strings come from LanguageResources, not from the passed resource manager.
            UpdateStrings();
        }

        /// <summary>
        /// Update all translated strings
        /// </summary>
        private void UpdateStrings()
        {
            mInfoLabel.Text = LanguageResources.GetString("HereYouCanSetupParametersForIEC103Protocol");

            // Clearing and refilling the items changes the selection, and the guard keeps
            // OnDataModelLanguageChange from saving that interim state.
            mStopPerform = true;
            mCBDataModelLang.Items.Clear();

            // The order matters: handlers map index 0 to reference language (true) and index 1 to
            // regional language.
            mCBDataModelLang.Items.AddRange(new object[] {
                LanguageResources.GetString("ReferenceLanguage"),
                LanguageResources.GetString("RegionalLanguage")});
            if (Studio.Settings.Properties.Settings.Default.IEC103DataModelLanguage)
            {
                mCBDataModelLang.SelectedIndex = 0;
            }
            else
            {
                mCBDataModelLang.SelectedIndex = 1;
            }

            // The date format items are not translated, so the stored string can match an item
            // directly.
            mCBDateFormatInEventLogs.SelectedItem = Studio.Settings.Properties.Settings.Default.DateFormatInEventLogs;

            mStopPerform = false;

            mLblDataModelLang.Text = LanguageResources.GetString("DefaultLanguageOfTheDataModel");
            mLblDateFormatInEventLogs.Text = LanguageResources.GetString("DateFormatInEventLogs");

            mTelegramRecordingActive.Text = LanguageResources.GetString("TelegramRecording");
            // The telegram combo box is rebuilt under the guard, so its SelectedIndexChanged
            // handler does not save during the refill.
            mStopPerform = true;
            mTelegramRecordingComboBox.Items.Clear();
            mTelegramRecordingComboBox.Items.AddRange(new object[] {
                LanguageResources.GetString("SingleLocation"),
                LanguageResources.GetString("SeparateFileForEachIED")
            });
            // Index 0 means a single location and index 1 means a separate file for each IED, as
            // in every other place that reads this combo box.
            if (Studio.Settings.Properties.Settings.Default.IEC103RecordTelegramToSingleLocation)
                mTelegramRecordingComboBox.SelectedIndex = 0;
            else
                mTelegramRecordingComboBox.SelectedIndex = 1;
            mStopPerform = false;
            mFileNameLabel.Text = LanguageResources.GetString("FileName");
            mAddPrefixCheckBox.Text = LanguageResources.GetString("AddConnectionPrefix");
            mAddSuffixCheckBox.Text = LanguageResources.GetString("AddTimestampSuffix");
            mExampleLabel.Text = LanguageResources.GetString("Example");
            mDirectoryLbl.Text = LanguageResources.GetString("Directory");
        }

        /// <summary>
        /// Called when telegram recording in file option changed
        /// </summary>
        private void OnCBTelegramRecordingInFile_CheckedChanged(object sender, EventArgs e)
        {
            // This handler follows the same guard-then-save pattern as the other handlers.
            if (mStopPerform)
            {
                return;
            }
            SaveTelegramSettings();
        }

        /// <summary>
        /// Called on filename changed for telegram recording
        /// </summary>
        private void OnTxtTelegramRecordingInFile_TextChanged(object sender, EventArgs e)
        {
            if (mStopPerform)
            {
                return;
            }

            // The text is trimmed, and empty text is ignored so the stored filename is never
            // cleared from here; the comparison ignores case, so changing "LOG.TXT" to "log.txt"
            // saves nothing.
            String newFilename = mTelegramFilename.Text.Trim();
            if (!String.IsNullOrEmpty(newFilename) && !newFilename.Equals(Studio.Settings.Properties.Settings.Default.IEC103TelegramFile, StringComparison.OrdinalIgnoreCase))
            {
                Studio.Settings.Properties.Settings.Default.IEC103TelegramFile = newFilename;
                Studio.Settings.Properties.Settings.Default.Save();
                mIsDriverInitialized = false;
                InitializeDriver();
            }

            // The preview is refreshed on every edit, even when nothing was saved.
            BuildExample();
        }

        /// <summary>
        /// Called on key press to reject characters not allowed in a filename
        /// </summary>
        private void OnTxtTelegramRecordingInFile_KeyPress(object sender, KeyPressEventArgs e)
        {
            //Avoid invalid characters, checking with a list
            //Avoid entering "." as a first character
            if (mInvalidChars.Contains(e.KeyChar) && !Char.IsControl(e.KeyChar) || (mTelegramFilename.Text.Length == 0 && e.KeyChar == '.'))
            {
                // Marking the key handled drops the character. Control keys such as Backspace pass
                // even though they appear in the invalid list, and a '.' is refused only as the
                // first character.
                e.Handled = true;
            }

            // KeyPress fires before the character reaches Text, so this preview shows the old
            // text; TextChanged rebuilds it once the character is applied.
            BuildExample();
        }

        /// <summary>
        /// Called if the date format in the event logs changed
        /// </summary>
        private void mCBDateFormatInEventLogs_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (mStopPerform)
            {
                return;
            }

            string currDateForm = Studio.Settings.Properties.Settings.Default.DateFormatInEventLogs;
            string newDateFormat = mCBDateFormatInEventLogs.SelectedItem.ToString();

            // Only a real change in the format string is saved and restarts the driver.
            if (currDateForm != newDateFormat)
            {
                Studio.Settings.Properties.Settings.Default.DateFormatInEventLogs = newDateFormat;
                Studio.Settings.Properties.Settings.Default.Save();
                mIsDriverInitialized = false;
                InitializeDriver();
            }
        }


        /// <summary>
        /// Called when the telegram recording option is changed
        /// </summary>
        private void mTelegramRecordingComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (mStopPerform)
            {
                return;
            }

            // The checkbox state is written in memory only; the mode change makes
            // IEC103RecordTelegramToSingleLocation differ, so SaveTelegramSettings calls Save and
            // persists both.
            Studio.Settings.Properties.Settings.Default.IEC103TelegramRecording = mTelegramRecordingActive.Checked;
            mTelegramGroupBox.Enabled = mTelegramRecordingActive.Checked;

            // The directory label, box and browse button are shown only for a single location
            // (index 0); the per-IED mode hides them.
            this.mDirSelectionButton.Visible = this.mDirectoryLbl.Visible = this.mTelegramDirectory.Visible = mTelegramRecordingComboBox.SelectedIndex == 0;

            SaveTelegramSettings();
        }

        /// <summary>
        /// Update the telegram recording controls
        /// </summary>
        private void UpdateTelegramControls()
        {
            // UpdatePage calls this under the guard, and the recording checkbox handler calls it
            // right after saving, so the values assigned here already match the settings.
            mTelegramGroupBox.Enabled = mTelegramRecordingActive.Checked = Studio.Settings.Properties.Settings.Default.IEC103TelegramRecording;

            if (Studio.Settings.Properties.Settings.Default.IEC103RecordTelegramToSingleLocation)
                mTelegramRecordingComboBox.SelectedIndex = 0;
            else
                mTelegramRecordingComboBox.SelectedIndex = 1;

            mTelegramFilename.Text = Studio.Settings.Properties.Settings.Default.IEC103TelegramFile;
            mTelegramDirectory.Text = Studio.Settings.Properties.Settings.Default.IEC103TelegramFolder;

            mAddSuffixCheckBox.Checked = Studio.Settings.Properties.Settings.Default.IEC103AddTelegramFileSuffix;
            mAddPrefixCheckBox.Checked = Studio.Settings.Properties.Settings.Default.IEC103AddTelegramFilePrefix;

            // This is the same visibility rule as in the combo box handler, applied on reload.
            this.mDirSelectionButton.Visible = this.mDirectoryLbl.Visible = this.mTelegramDirectory.Visible = mTelegramRecordingComboBox.SelectedIndex == 0;

            // The filename box and both checkboxes get an explicit Enabled state that follows the
            // group box.
            if (mTelegramGroupBox.Enabled)
            {
                mTelegramFilename.Enabled = true;
                mAddPrefixCheckBox.Enabled = mAddSuffixCheckBox.Enabled = true;
            }
            else
            {
                mTelegramFilename.Enabled = false;
                mAddPrefixCheckBox.Enabled = mAddSuffixCheckBox.Enabled = false;
            }

            BuildExample();
        }

        /// <summary>
        /// Performs necessary validations on the options configured
        /// </summary>
        /// <param name="errorMsg">error message if option validations fail</param>
        /// <returns>true if option validations succeed</returns>
        public override bool ValidateConfiguration(ref string errorMsg)
        {
            // Index 0 means a single location.
            bool bRecordTelegramToSingleFile = (mTelegramRecordingComboBox.SelectedIndex == 0);

            // Validation runs only when recording is enabled with a single location; the per-IED
            // mode and a disabled recording always pass.
            if (mTelegramGroupBox.Enabled && bRecordTelegramToSingleFile)
            {
                try
                {
                    string filename = mTelegramFilename.Text.Trim();
                    string directory = mTelegramDirectory.Text.Trim();
                    if (filename.Length < 1)
                    {
                        throw new Exception(LanguageResources.GetString("TelegramFilenameCannotBeEmpty"));
                    }
                    // The folder must already exist; validation does not create it.
                    if (directory.Length < 1 || !Directory.Exists(directory))
                    {
                        throw new Exception(LanguageResources.GetString("TelegramDirectoryIsIncorrect"));
                    }
                    DirectoryInfo dir = new DirectoryInfo(directory);
                    // Write access to the folder is checked through CurrentUserSecurity.HasAccess,
                    // and a false result fails validation.
                    CurrentUserSecurity dSec = new CurrentUserSecurity();
                    FileInfo file = new FileInfo(Path.Combine(mTelegramDirectory.Text, Path.GetRandomFileName()));

                    if (!dSec.HasAccess(dir, FileSystemRights.Write))
                    {
                        throw new Exception(LanguageResources.GetString("UnableToAccessTelegramFile"));
                    }
                }
                catch (Exception exception)
                {
                    // Any exception raised in the block, whether one of the localized ones above
                    // or one from the path APIs, becomes the message returned to the caller.
                    errorMsg = exception.Message;
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Saves the telegram recording settings if they changed
        /// </summary>
        private void SaveTelegramSettings()
        {
            // Six values are compared; if any one differs, all six are written, with a single Save
            // and a single driver reinitialization.
            bool bRecordTelegramToSingleFile = (mTelegramRecordingComboBox.SelectedIndex == 0);
            bool addPrefix = mAddPrefixCheckBox.Checked;
            bool addSuffix = mAddSuffixCheckBox.Checked;

            // The recording flag is taken from the group box's Enabled state, not directly from
            // the checkbox.
            if (Studio.Settings.Properties.Settings.Default.IEC103TelegramRecording != mTelegramGroupBox.Enabled ||
                Studio.Settings.Properties.Settings.Default.IEC103RecordTelegramToSingleLocation != bRecordTelegramToSingleFile ||
                Studio.Settings.Properties.Settings.Default.IEC103TelegramFile != mTelegramFilename.Text ||
                Studio.Settings.Properties.Settings.Default.IEC103TelegramFolder != mTelegramDirectory.Text ||
                Studio.Settings.Properties.Settings.Default.IEC103AddTelegramFilePrefix != addPrefix ||
                Studio.Settings.Properties.Settings.Default.IEC103AddTelegramFileSuffix != addSuffix)
            {
                Studio.Settings.Properties.Settings.Default.IEC103TelegramRecording = mTelegramGroupBox.Enabled;
                Studio.Settings.Properties.Settings.Default.IEC103RecordTelegramToSingleLocation = bRecordTelegramToSingleFile;
                // The filename and folder are stored here as typed, without trimming.
                Studio.Settings.Properties.Settings.Default.IEC103TelegramFile = mTelegramFilename.Text;
                Studio.Settings.Properties.Settings.Default.IEC103TelegramFolder = mTelegramDirectory.Text;
                Studio.Settings.Properties.Settings.Default.IEC103AddTelegramFilePrefix = addPrefix;
                Studio.Settings.Properties.Settings.Default.IEC103AddTelegramFileSuffix = addSuffix;
                Studio.Settings.Properties.Settings.Default.Save();

                mIsDriverInitialized = false;
                InitializeDriver();
            }
        }

        /// <summary>
        /// Enable or disable IEC-103 telegram recording in file
        /// </summary>
        private void mtelegramRecordingActive_CheckedChanged(object sender, EventArgs e)
        {
            if (mStopPerform)
            {
                return;
            }

            // The group box is enabled first because SaveTelegramSettings reads the recording flag
            // from it; UpdateTelegramControls then brings the child controls into line.
            mTelegramGroupBox.Enabled = mTelegramRecordingActive.Checked;

            SaveTelegramSettings();
            UpdateTelegramControls();
        }

        /// <summary>
        /// Invoked on "suffixCheckBox" checked changed
        /// </summary>
        private void addSuffixCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            if (mStopPerform)
            {
                return;
            }

            // The preview changes only in whether the connection prefix or timestamp suffix is
            // shown.
            SaveTelegramSettings();
            BuildExample();
        }

        /// <summary>
        /// Invoked on dirSelectionButton click event
        /// </summary>
        private void dirSelectionButton_Click(object sender, EventArgs e)
        {
            // The using block disposes the dialog after it closes.
            using (var folderBrowserDialog = new FolderBrowserDialog())
            {
                var result = folderBrowserDialog.ShowDialog();

                // On cancel or a blank path the box keeps its text. Otherwise the assignment
                // raises TextChanged, and that handler saves the new folder.
                if (result == DialogResult.OK && !string.IsNullOrWhiteSpace(folderBrowserDialog.SelectedPath))
                {
                    this.mTelegramDirectory.Text = folderBrowserDialog.SelectedPath;
                }
            }
        }

        /// <summary>
        /// Called if the prefix checkbox is changed
        /// </summary>
        private void addPrefixcheckBox_CheckedChanged(object sender, EventArgs e)
        {
            if (mStopPerform)
            {
                return;
            }

            SaveTelegramSettings();
            BuildExample();
        }

        /// <summary>
        /// Build the example for the telegram naming with timestamp and
        /// alter it if the prefix or suffix is selected
        /// </summary>
        private void BuildExample()
        {
            // The preview is assembled as label text, optional prefix, base name, optional sample
            // timestamp, then extension; for "trace.log" with both boxes checked it reads
            // "<Example> COM1 trace <timestamp>.log".
            StringBuilder exampleSB = new StringBuilder(LanguageResources.GetString("Example"));

            exampleSB.Append(" ");

            if (mAddPrefixCheckBox.Checked)
            {
                exampleSB.Append("COM1 ");
            }

            // The extension is removed here and added back at the end, so the suffix sits before
            // the extension and not after it.
            string filename = Path.GetFileNameWithoutExtension(mTelegramFilename.Text);
            exampleSB.Append(filename);

            if (mAddSuffixCheckBox.Checked)
            {
                exampleSB.Append(" 2021-01-01 23.30.26");
            }
            /*Adding the file extension to the preview*/
            string extension = Path.GetExtension(this.mTelegramFilename.Text);
            // GetExtension returns an empty string when there is no extension, so nothing is
            // added.
            if (extension.Length > 0)
            {
                exampleSB.Append(extension);
            }

            mExampleLabel.Text = exampleSB.ToString();
        }

        /// <summary>
        /// Called if the directory is changed for the telegram log
        /// </summary>
        private void mTelegramDirectory_TextChanged(object sender, EventArgs e)
        {
            if (mStopPerform)
            {
                return;
            }

            String newTelegramDirectory = mTelegramDirectory.Text.Trim();
            // Like the filename handler, this trims the text, ignores empty text and compares
            // without case, so only a real folder change is saved.
            if (!String.IsNullOrEmpty(newTelegramDirectory) && !newTelegramDirectory.Equals(Studio.Settings.Properties.Settings.Default.IEC103TelegramFolder, StringComparison.OrdinalIgnoreCase))
            {
                Studio.Settings.Properties.Settings.Default.IEC103TelegramFolder = mTelegramDirectory.Text.Trim();
                Studio.Settings.Properties.Settings.Default.Save();

                mIsDriverInitialized = false;
                InitializeDriver();
            }

            // The preview is refreshed on every edit, even when nothing was saved.
            BuildExample();
        }

        private void IEC103OptionsPage_Load(object sender, EventArgs e)
        {
            // When the folder box is still blank at load, it falls back to IEC103LogDir. That
            // assignment raises TextChanged, which can save the value as the telegram folder.
            if (mTelegramDirectory.Text.Trim().Length < 1)
            {
                mTelegramDirectory.Text = Studio.Settings.Properties.Settings.Default.IEC103LogDir;
            }
        }
    }
}
